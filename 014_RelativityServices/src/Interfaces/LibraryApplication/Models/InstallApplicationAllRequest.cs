namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	/// <summary>
	/// Request object to install an application into all workspaces.
	/// </summary>
	public class InstallApplicationAllRequest
	{
		/// <summary>
		/// Gets or sets the install target mode.
		/// </summary>
		public ApplicationInstallTargetOption Mode { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the lock should be released. Will not work with install and ribbon applications.
		/// </summary>
		public bool UnlockApplications { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="InstallApplicationAllRequest" /> class.
		/// </summary>
		public InstallApplicationAllRequest()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="InstallApplicationAllRequest" /> class.
		/// </summary>
		public InstallApplicationAllRequest(ApplicationInstallTargetOption mode)
		{
			// UnlockApplications keeps its default of false; set it on the instance when locks
			// should be released.
			Mode = mode;
		}
	}
}
