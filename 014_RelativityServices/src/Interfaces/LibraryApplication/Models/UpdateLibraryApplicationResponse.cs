namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Library Application Update response object.
	/// </summary>
	public class UpdateLibraryApplicationResponse : IHasInstallStatus
	{
		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the list of actions.
		/// </summary>
		public List<Action> Actions { get; set; }

		/// <summary>
		/// Gets or sets the application install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets the install status object.
		/// </summary>
		public InstallStatus InstallStatus { get; set; }

		/// <summary>
		/// Gets or sets the messages to indicate the status of install request.
		/// </summary>
		public List<string> Messages { get; set; }
	}
}
