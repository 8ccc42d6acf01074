namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents the num and name of outdated applications if any exists.
	/// </summary>
	public class GetOutdatedWorkspacesResponse
	{
		/// <summary>
		/// Gets or sets the Application Identifier.
		/// </summary>
		public ObjectIdentifier ApplicationIdentifier { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this application is global.
		/// </summary>
		public bool IsGlobalApplication { get; set; }

		/// <summary>
		/// Gets or sets the count of outdated workspaces.
		/// </summary>
		public int OutdatedWorkspacesCount { get; set; }

		/// <summary>
		/// Gets or sets an action to update the outdated applications.
		/// </summary>
		public Action UpdateOutdatedApplications { get; set; }

		/// <summary>
		/// Gets or sets the payload for the update action.
		/// </summary>
		public InstallApplicationAllRequest UpdateOutdatedApplicationsPayload { get; set; }
	}
}
