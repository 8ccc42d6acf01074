namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Specifies the state of the license attached to a library application.
    /// </summary>
    public enum LicenseStatus
    {
        /// <summary>
        /// No application was found, therefore the status is not applicable.
        /// </summary>
        NotApplicable = 0,

        /// <summary>
        /// The library application has a valid license for the current date.
        /// </summary>
        Valid = 1,

        /// <summary>
        /// The library application has a license but the license expired.
        /// </summary>
        Expired = 2,

        /// <summary>
        /// The library application has a license missing or corrupt.
        /// </summary>
        Invalid = 3,
    }
}
