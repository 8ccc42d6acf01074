namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a value object result of installing a batch of applications.
	/// </summary>
	public class InstallApplicationResult : IHasInstallStatus
	{
		/// <summary>
		/// Gets or sets the workspace identifier.
		/// </summary>
		public ObjectIdentifier WorkspaceIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the application install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets success message for successful operation.
		/// </summary>
		/// <value>
		/// The success message.
		/// </value>
		public List<string> Messages { get; set; }

		/// <summary>
		/// Gets or sets the install status object.
		/// </summary>
		public InstallStatus InstallStatus { get; set; }
	}
}
