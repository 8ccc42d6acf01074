namespace Relativity.Services.View
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.ObjectTypeReference;
	using Relativity.Services.User;

	/// <summary>
	/// View Manager service.
	/// </summary>
	[WebService("View Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IViewManager : IDisposable
	{
		/// <summary>
		/// Reads a single view.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		/// <param name="viewArtifactID">The artifact ID of the view.</param>
		Task<View> ReadSingleAsync(int workspaceArtifactID, int viewArtifactID);

		/// <summary>
		/// Creates a single view.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		/// <param name="viewDTO">The view to create.</param>
		/// <returns>The artifact ID of the created view.</returns>
		Task<int> CreateSingleAsync(int workspaceArtifactID, View viewDTO);

		/// <summary>
		/// Updates a single view.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		/// <param name="viewDTO">The view to update.</param>
		Task UpdateSingleAsync(int workspaceArtifactID, View viewDTO);

		/// <summary>
		/// Retrieves view owners.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		Task<List<UserRef>> GetViewOwnersAsync(int workspaceArtifactID);

		/// <summary>
		/// Retrieves object types.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		Task<List<ObjectTypeRef>> GetObjectTypesAsync(int workspaceArtifactID);

		/// <summary>
		/// Gets the access status of a view.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		/// <param name="artifactID">The artifact ID of the view.</param>
		Task<ViewAccessStatus> GetAccessStatusAsync(int workspaceArtifactID, int artifactID);

		/// <summary>
		/// Checks whether a view is locked.
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace ID.</param>
		/// <param name="viewDTO">The view to check.</param>
		Task<bool> GetIsViewLockedAsync(int workspaceArtifactID, View viewDTO);
	}
}
