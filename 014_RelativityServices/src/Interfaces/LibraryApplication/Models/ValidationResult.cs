namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents a validation result object for batch installs.
	/// </summary>
	public class ValidationResult
	{
		/// <summary>
		/// Gets or sets the application object identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets the workspace identifier.
		/// </summary>
		public ObjectIdentifier WorkspaceIdentifier { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the validation checks passed for a given workspace.
		/// </summary>
		public bool Success { get; set; }

		/// <summary>
		/// Gets or sets the list of errors that prevented the batch install from being initialized for the given workspace.
		/// They indicate why Success == false.
		/// </summary>
		public List<string> Errors { get; set; }

		/// <summary>
		/// Gets or sets the list of conflicts to address before install. These may be resolved at the time of install or in a subsequent step depending on the chosen approach.
		/// </summary>
		public List<ApplicationInstallConflict> Conflicts { get; set; }
	}
}
