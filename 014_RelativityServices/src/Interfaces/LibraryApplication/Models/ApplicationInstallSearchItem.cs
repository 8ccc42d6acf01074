namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a single application install found by a search.
	/// </summary>
	public class ApplicationInstallSearchItem : IHasInstallStatus
	{
		/// <summary>
		/// Gets or sets the application install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public DisplayableObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the workspace identifier.
		/// </summary>
		public DisplayableObjectIdentifier WorkspaceIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the client identifier.
		/// </summary>
		public DisplayableObjectIdentifier ClientIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the matter identifier.
		/// </summary>
		public DisplayableObjectIdentifier MatterIdentifier { get; set; }

		/// <summary>
		/// Gets or sets a message about the install.
		/// </summary>
		public string Message { get; set; }

		/// <summary>
		/// Gets or sets the root folder identifier.
		/// </summary>
		public int RootFolderID { get; set; }

		/// <summary>
		/// Gets or sets the install status object.
		/// </summary>
		public InstallStatus InstallStatus { get; set; }

		/// <summary>
		/// Gets or sets the version of the installed application.
		/// </summary>
		public string Version { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the installed application is out of date.
		/// </summary>
		public bool IsOutOfDate { get; set; }

		/// <summary>
		/// Gets or sets the user that installed the application.
		/// </summary>
		public DisplayableObjectIdentifier InstalledBy { get; set; }

		/// <summary>
		/// Gets or sets the date the installation started.
		/// </summary>
		public DateTime? StartedOn { get; set; }

		/// <summary>
		/// Gets or sets the completion date.
		/// </summary>
		public DateTime? CompletedOn { get; set; }
	}
}
