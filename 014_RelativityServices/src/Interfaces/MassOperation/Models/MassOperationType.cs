namespace Relativity.Services.Interfaces.MassOperation.Models
{
    /// <summary>
    /// The type of Mass Operation.
    /// </summary>
    public enum MassOperationType
    {
        /// <summary>
        /// Custom Page Mass Operation type.
        /// </summary>
        CustomPageMassOperation = 1,

        /// <summary>
        /// Event Handler Mass Operation type.
        /// </summary>
        EventHandlerMassOperation = 2,
    }
}
