namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a response object of retrying a library application install.
	/// </summary>
	public class RetryLibraryInstallResponse : IHasInstallStatus
	{
		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the application install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets the install status.
		/// </summary>
		public InstallStatus InstallStatus { get; set; }
	}
}
