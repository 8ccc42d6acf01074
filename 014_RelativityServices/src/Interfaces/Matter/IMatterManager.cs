namespace Relativity.Services.Interfaces.Matter
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.Matter.Models;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Services to work with <see cref="MatterResponse"/>s in Relativity.
	/// </summary>
	[WebService("Matter Manager")]
	[RoutePrefix("workspace/{workspaceID:int}/matters")]
    [ServiceAudience(Audience.Public)]
    public interface IMatterManager : IDisposable
    {
		/// <summary>
		/// Creates a new <see cref="MatterResponse"/>.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="matterRequest">The matter request.</param>
		/// <returns>
		/// Returns the <see cref="MatterResponse.MatterArtifactID"/> of the matter that was created.
		/// </returns>
		[HttpPost]
        [Route("")]
        Task<int> CreateAsync(int workspaceID, MatterRequest matterRequest);

		/// <summary>
		/// Gets the specified <see cref="MatterResponse"/>.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="matterID">The ID of the <see cref="MatterResponse"/> object to read.</param>
		/// <returns>
		/// Returns the <see cref="MatterResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{matterID:int}")]
        Task<MatterResponse> ReadAsync(int workspaceID, int matterID);

		/// <summary>
		/// Gets the specified <see cref="MatterResponse"/>.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="matterID">The ID of the <see cref="MatterResponse"/> object to read.</param>
		/// <param name="includeMetadata">Will hydrate the metadata properties on the response object if true. Defaults to false.</param>
		/// <param name="includeActions">Will hydrate the <see cref="MatterResponse.Actions"/> navigation property if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="MatterResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{matterID:int}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<MatterResponse> ReadAsync(int workspaceID, int matterID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates an existing <see cref="MatterResponse"/>.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="matterID">The matter ID of the <see cref="MatterResponse"/> object to update.</param>
		/// <param name="matterRequest">The updated matter.</param>
		[HttpPut]
        [Route("{matterID:int}")]
        Task UpdateAsync(int workspaceID, int matterID, MatterRequest matterRequest);

		/// <summary>
		/// Updates an existing <see cref="MatterResponse"/>.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="matterID">The matter ID of the <see cref="MatterResponse"/> object to update.</param>
		/// <param name="matterRequest">The updated matter.</param>
		/// <param name="lastModifiedOn">The last timestamp this artifact was modified. This is used for optimistic concurrency checks.</param>
		[HttpPut]
        [Route("{matterID:int}")]
        Task UpdateAsync(int workspaceID, int matterID, MatterRequest matterRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes an existing <see cref="MatterResponse"/>.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="matterID">The matter ID of the <see cref="MatterResponse"/> task to delete.</param>
		[HttpDelete]
        [Route("{matterID:int}")]
        Task DeleteAsync(int workspaceID, int matterID);

		/// <summary>
		/// Gets a list of available clients for the specified workspace.
		/// </summary>
		/// <param name="workspaceID">The source workspace ID.</param>
		/// <returns>
		/// Returns a list of the available clients for the <see cref="MatterResponse"/>'s engagement in the specified workspace.
		/// </returns>
		[HttpGet]
        [Route("~/workspace/{workspaceID:int}/availableclients")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableClientsAsync(
            int workspaceID);

		/// <summary>
		/// Gets a list of all available matter statuses.
		/// </summary>
		/// <param name="workspaceID">The source workspace ID.</param>
		/// <returns>
		/// Returns a list of the available matter statuses.
		/// </returns>
		[HttpGet]
        [Route("~/workspace/{workspaceID:int}/availablestatuses")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableStatusesAsync(int workspaceID);
    }
}
