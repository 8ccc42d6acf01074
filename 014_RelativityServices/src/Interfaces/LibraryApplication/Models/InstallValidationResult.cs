namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents the result of Install validatiion for failures.
	/// </summary>
	public class InstallValidationResult
	{
		/// <summary>
		/// Gets or sets an action used for a retry request or a confict to be filled in.
		/// </summary>
		public Action RetryInstallAction { get; set; }

		/// <summary>
		/// Gets or sets the pre-filled body for a retry request with current conflicts prepopulated.
		/// </summary>
		public InstallApplicationRequest RetryInstallRequestTemplate { get; set; }

		/// <summary>
		/// Gets or sets the install conflicts.
		/// </summary>
		public List<ApplicationInstallConflict> InstallConflicts { get; set; }
	}
}
