namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Shared contract for install results that report a status together with the identifier of the
    /// install job behind it.
    /// </summary>
    public interface IHasInstallStatus
    {
        /// <summary>
        /// Gets or sets the install status.
        /// </summary>
        InstallStatus InstallStatus { get; set; }

		/// <summary>
		/// Gets or sets the application install job identifier.
		/// </summary>
		int ApplicationInstallID { get; set; }
	}
}
