using Relativity.Kepler.Services;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.Interfaces.Tab.Models;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.Tab
{
	/// <summary>
	/// Represents the service for managing Tabs.
	/// </summary>
	[WebService("Tab Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/tabs")]
	public interface ITabManager : IDisposable
	{
		/// <summary>
		/// Creates a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tab">The Tab definition used to create.</param>
		/// <returns>The ArtifactID of the created Tab.</returns>
		[HttpPost]
		[Route("")]
		Task<int> CreateAsync(int workspaceID, TabRequest tab);

		/// <summary>
		/// Reads a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tabID">The ArtifactID of the desired Tab.</param>
		/// <param name="includeMetadata">True to include metadata for each field in the response.</param>
		/// <param name="includeActions">True to include lists of actions that the user can perform.</param>
		/// <returns>The requested Tab.</returns>
		[HttpGet]
		[Route("{tabID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<TabResponse> ReadAsync(int workspaceID, int tabID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Reads a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tabID">The ArtifactID of the desired Tab.</param>
		/// <returns>The requested Tab.</returns>
		[HttpGet]
		[Route("{tabID:int}")]
		Task<TabResponse> ReadAsync(int workspaceID, int tabID);

		/// <summary>
		/// Updates a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tab">The Tab definition used to update.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpPut]
		[Route("")]
		Task UpdateAsync(int workspaceID, TabRequest tab);

		/// <summary>
		/// Updates a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tab">The Tab definition used to update.</param>
		/// <param name="lastModifiedOn">LastModifiedOn is used for concurrent editing of the artifact. If the lastModifiedOn is provided, we'll check to see if the artifact has been changed since that time before saving the artifact.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpPut]
		[Route("")]
		Task UpdateAsync(int workspaceID, TabRequest tab, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tabID">The ArtifactID of the desired Tab.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpDelete]
		[Route("{tabID:int}")]
		Task DeleteAsync(int workspaceID, int tabID);

		/// <summary>
		/// Returns the meta for a Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <returns>The requested Tab meta.</returns>
		[HttpGet]
		[Route("meta")]
		Task<Meta> GetMetaAsync(int workspaceID);

		/// <summary>
		/// Returns the list of available parents for Tab creation.
		/// </summary>
		/// <param name="workspaceID">The workspaceId of the workspace context.</param>
		/// <returns>A list of available parents for Tab creation.</returns>
		[HttpGet]
		[Route("parents")]
		Task<List<NameIDPair>> GetAvailableParentsAsync(int workspaceID);

		/// <summary>
		/// Returns the list of available object types for Tab creation.
		/// </summary>
		/// <param name="workspaceID">The workspaceId of the workspace context.</param>
		/// <returns>A list of available object types for Tab creation.</returns>
		[HttpGet]
		[Route("objecttypes")]
		Task<List<NameIDPair>> GetAvailableObjectTypesAsync(int workspaceID);

		/// <summary>
		/// Returns the list of available object types for tab creation.
		/// </summary>
		/// <param name="workspaceID">The workspaceId of the workspace context.</param>
		/// <param name="tabID">The ArtifactID of the desired Tab.</param>
		/// <returns>A list of available object types for a tab.</returns>
		[HttpGet]
		[Route("{tabID:int}/objecttypes")]
		Task<List<NameIDPair>> GetAvailableObjectTypesAsync(int workspaceID, int tabID);

		/// <summary>
		/// Gets the list of all Tabs with viewOrder for the given workspace.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <returns>The list of TabViewOrders.</returns>
		[HttpGet]
		[Route("vieworderlist")]
		Task<List<TabViewOrder>> GetViewOrderList(int workspaceID);

		/// <summary>
		/// Gets the list of all dependencies for this Tab.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the Tab is associated.</param>
		/// <param name="tabID">The ArtifactID of the desired Tab.</param>
		/// <returns>The list of dependencies.</returns>
		[HttpGet]
		[Route("{tabID:int}/dependencylist")]
		Task<List<Dependency>> GetDependencyList(int workspaceID, int tabID);

		/// <summary>
		/// Returns a list of all the NavigationTabs in this workspace that the user has permission to view.
		/// </summary>
		/// <param name="workspaceID">The workspace in which we are fetching tabs.</param>
		/// <returns>A list of all the NavigationTabs in this workspace that the user has permission to view.</returns>
		[HttpGet]
		[Route("navigationtabs")]
		Task<List<NavigationTabResponse>> GetAllNavigationTabs(int workspaceID);

	}
}
