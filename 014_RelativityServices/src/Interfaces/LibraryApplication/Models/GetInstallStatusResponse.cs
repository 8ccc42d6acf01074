namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Represents an application's install status.
	/// </summary>
	public class GetInstallStatusResponse : IHasInstallStatus
	{
		/// <summary>
		/// Gets the install identifier.
		/// </summary>
		public int ApplicationInstallID { get; set; }

		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the workspace identifier.
		/// </summary>
		public ObjectIdentifier WorkspaceIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the workspace name.
		/// </summary>
		public string WorkspaceName { get; set; }

		/// <summary>
		/// Gets or sets the the client identifier.
		/// </summary>
		public DisplayableObjectIdentifier Client { get; set; }

		/// <summary>
		/// Gets or sets the the matter identifier.
		/// </summary>
		public DisplayableObjectIdentifier Matter { get; set; }

		/// <summary>
		/// Gets or sets success message for successful operation.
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
		/// Gets or sets the validation result.
		/// </summary>
		public InstallValidationResult ValidationResult { get; set; }

		/// <summary>
		/// Gets or sets the version of the installed application.
		/// </summary>
		public string Version { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the installed application is out of date.
		/// </summary>
		public bool IsOutOfDate { get; set; }

		/// <summary>
		/// Gets or sets the install status object.
		/// </summary>
		public List<string> ValidationMessages { get; set; }

		/// <summary>
		/// Gets or sets the errors relating to install execution.
		/// </summary>
		public List<ApplicationInstallDetail> Errors { get; set; }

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
		/// If null the install is still in process or has not started yet.
		/// </summary>
		public DateTime? CompletedOn { get; set; }

		/// <summary>
		/// Gets or sets an action to GetCurrent on the Install Status Manager.
		/// </summary>
		public Action GetCurrentInstallStatus { get; set; }
	}
}
