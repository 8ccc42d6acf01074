namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents stauts of an application install.
	/// </summary>
	public class InstallStatus
	{
		/// <summary>
		/// Gets or sets the install status code.
		/// </summary>
		public InstallStatusCode Code { get; set; }

		/// <summary>
		/// Gets or sets a message about the installation.
		/// </summary>
		public string Message { get; set; }

		/// <summary>
		/// Gets or sets details regarding the failure.
		/// </summary>
		public string Details { get; set; }

		/// <summary>
		/// Gets or sets an action used to retrieve install details from a relevant endpoint.
		/// </summary>
		public Action GetDetailsAction { get; set; }


		/// <summary>
		/// Gets or sets an action to retry install.
		/// </summary>
		public Action RetryInstallAction { get; set; }

		/// <summary>
		/// Gets or sets an action to cancel install.
		/// </summary>
		public Action CancelInstallAction { get; set; }
	}
}
