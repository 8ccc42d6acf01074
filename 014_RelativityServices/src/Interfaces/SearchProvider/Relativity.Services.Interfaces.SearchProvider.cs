using Relativity.Kepler.Services;
using Relativity.Services.Interfaces.SearchProvider.Models;
using Relativity.Services.Interfaces.Shared;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.SearchProvider
{
	/// <summary>
	/// Represents the service for managing SearchProviders.
	/// </summary>
	[WebService("SearchProvider Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/searchproviders")]
	public interface ISearchProviderManager : IDisposable
	{
		/// <summary>
		/// Create a SearchProvider.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the SearchProvider is associated.</param>
		/// <param name="searchProvider">The SearchProvider definition used to create.</param>
		/// <returns>The ArtifactID of the created SearchProvider.</returns>
		[HttpPost]
		[Route("")]
		Task<int> CreateAsync(int workspaceID, SearchProviderRequest searchProvider);

		/// <summary>
		/// Read a SearchProvider.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the SearchProvider is associated.</param>
		/// <param name="searchProviderArtifactID">The ArtifactID of the desired SearchProvider.</param>
		/// <param name="includeMetadata">True to include metadata for each artifact field in the response.</param>
		/// <param name="includeActions">True to include lists of actions that the user can perform.</param>
		/// <returns>The requested SearchProvider.</returns>
		[HttpGet]
		[Route("{searchProviderArtifactID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<SearchProviderResponse> ReadAsync(int workspaceID, int searchProviderArtifactID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Read a SearchProvider.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the SearchProvider is associated.</param>
		/// <param name="searchProviderArtifactID">The ArtifactID of the desired SearchProvider.</param>
		/// <returns>The requested SearchProvider.</returns>
		[HttpGet]
		[Route("{searchProviderArtifactID:int}")]
		Task<SearchProviderResponse> ReadAsync(int workspaceID, int searchProviderArtifactID);

		/// <summary>
		/// Update a SearchProvider.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the SearchProvider is associated.</param>
		/// <param name="searchProviderArtifactID">The ArtifactID of the desired SearchProvider.</param>
		/// <param name="searchProvider">The SearchProvider definition used to update.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpPut]
		[Route("{searchProviderArtifactID:int}")]
		Task UpdateAsync(int workspaceID, int searchProviderArtifactID, SearchProviderRequest searchProvider);

		/// <summary>
		/// Delete a SearchProvider.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the SearchProvider is associated.</param>
		/// <param name="searchProviderArtifactID">The ArtifactID of the desired SearchProvider.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpDelete]
		[Route("{searchProviderArtifactID:int}")]
		Task DeleteAsync(int workspaceID, int searchProviderArtifactID);

		/// <summary>
		/// Gets the list of all dependencies for this SearchProvider.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the SearchProvider is associated.</param>
		/// <param name="searchProviderArtifactID">The ArtifactID of the desired SearchProvider.</param>
		/// <returns>The list of dependencies.</returns>
		[HttpGet]
		[Route("{searchProviderArtifactID:int}/dependencylist")]
		Task<List<Dependency>> GetDependencyList(int workspaceID, int searchProviderArtifactID);
	}
}
