namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Specifies whether a <see cref="LibraryApplication"/> requirement is required.
    /// </summary>
    public enum LibraryApplicationRequiredFlag
    {
        /// <summary>
        /// Optional.
        /// </summary>
        Optional = 0,

        /// <summary>
        /// Required.
        /// </summary>
        Required = 1,

        /// <summary>
        /// Required if present.
        /// </summary>
        RequiredIfPresent = 2,

        /// <summary>
        /// Unknown requirement.
        /// </summary>
        Unknown = 3,
    }
}
