namespace Relativity.Transfer
{
    /// <summary>
    /// This is new validation based on Relativity instance setting.
    /// </summary>
    public interface IPathValidationProvider : IPathValidator
    {
        /// <summary>
        /// Adds a validator to the provider; the provider is itself a validator.
        /// </summary>
        void Register(IPathValidator pathValidator);
    }
}
