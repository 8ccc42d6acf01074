namespace Relativity.Services.Interfaces.EventHandler.Models
{
    /// <summary>
    /// An enumeration representing the event handler execution.
    /// </summary>
    public enum EventHandlerExecution
    {
        /// <summary>
        /// The console.
        /// </summary>
        Console = 1,

        /// <summary>
        /// The list page interaction.
        /// </summary>
        ListPageInteraction = 2,

        /// <summary>
        /// The page interaction.
        /// </summary>
        PageInteraction = 3,
        
        /// <summary>
        /// The post copy.
        /// </summary>
        PostCopy = 4,

        /// <summary>
        /// The post save.
        /// </summary>
        PostSave = 5,

        /// <summary>
        /// The pre cascade delete.
        /// </summary>
        PreCascadeDelete = 6,

        /// <summary>
        /// The pre copy.
        /// </summary>
        PreCopy = 7,

        /// <summary>
        /// The pre delete.
        /// </summary>
        PreDelete = 8,

        /// <summary>
        /// The pre load.
        /// </summary>
        PreLoad = 9,

        /// <summary>
        /// The pre mass delete.
        /// </summary>
        PreMassDelete = 10,

        /// <summary>
        /// The pre save.
        /// </summary>
        PreSave = 11,

        /// <summary>
        /// The save.
        /// </summary>
        Save = 12
    }
}
