namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using System.Collections.Generic;

	/// <summary>
	/// This class is the public contract used to install a Relativity application to all or a subset of workspaces in a Relativity instance or a ribbon client extension to a subset of workspaces in a Relativity instance.
	/// This operation works on Relativity servers, runs validation, and creates an asynchronous job if validation passes.
	/// The results objects conform to the Relativity Application Mass Operation type and are intended to be presented to the end-user to generate a progress tracking modal the user can close while install is in progress.
	/// If the API is used for a batch application, lead service must not be pinged for a created job.
	/// </summary>
	public class InstallApplicationRequest : IInstallApplicationRequest
	{
		/// <summary>
		/// Gets or sets the workspace identifiers.
		/// </summary>
		public List<int> WorkspaceIDs { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether to remove conditional install locks during application install.
		/// This is not used for ribbon client extensions.
		/// </summary>
		public bool UnlockApplications { get; set; }

		/// <summary>
		/// Gets or sets the conflict resolutions to address any conflicts during install. This only requires the required values for the conflict resolution options. Install conflicts generates required default values or already populates the values for you.
		/// If conflicts aren't resolved, the install will fail.
		/// </summary>
		public List<ApplicationInstallConflictResolution> ConflictResolutions { get; set; }
	}
}
