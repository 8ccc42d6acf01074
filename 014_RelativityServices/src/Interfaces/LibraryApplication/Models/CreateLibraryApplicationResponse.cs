namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a response object to CreateLibraryApplication InvokeVoid call.
	/// </summary>
	public class CreateLibraryApplicationResponse : IHasInstallStatus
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
	}
}
