using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Services.Field;
using Relativity.Services.Objects.DataContracts;
using Relativity.Kepler.Services;
using Relativity.Services.User;

namespace Relativity.Services.Search
{
	/// <summary>
	/// Provides methods for managing Search Container objects.
	/// </summary>
	[WebService("Search Container Manager")]
	[ServiceAudience(Audience.Public)]
	public interface ISearchContainerManager : System.IDisposable
	{
		/// <summary>
		/// Creates a single Search Container given an SearchContainer object.
		/// </summary>
		/// <param name="searchContainer">The Container object to use in creating the container.</param>
		/// <returns>Artifact ID of the newly created Container</returns>
		Task<int> CreateSingleAsync(int workspaceArtifactID, SearchContainer searchContainer);

		/// <summary>
		/// Updates a single Search Container from the Relativity application.
		/// </summary>
		/// <param name="searchContainer">The complete attribute values to be assigned to the Container.</param>
		Task UpdateSingleAsync(int workspaceArtifactID, SearchContainer searchContainer);

		/// <summary>
		/// Deletes a single Search Container from the Relativity application.
		/// </summary>
		/// <param name="searchContainerArtifactID">The id of the Search Container to delete.</param>
		Task DeleteSingleAsync(int workspaceArtifactID, int searchContainerArtifactID);

		/// <summary>
		/// Begins a query that returns a data transfer object (DTO) representing the Search Container's attribute values, for each Search Container that meets the search criteria.
		/// </summary>
		/// <param name="query">The query to execute.</param>
		/// <param name="length">The maximum number of the Search Containers found to return at one time.</param>
		/// <returns>Query results DTO representing the collection of Search Containers that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<SearchContainerQueryResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query, int length);

		/// <summary>
		/// 	Begins a query that returns a data transfer object (DTO) representing the Search Container's attribute values, for each Search Container that meets the search criteria.
		/// </summary>
		/// <param name="query">The query to execute.</param>
		/// <returns>Query results DTO representing the collection of Search Containers that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<SearchContainerQueryResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query);

		/// <summary>
		/// Retrieves the next set of Search Container search results for an existing search query.
		/// </summary>
		/// <param name="queryToken">The token used to identify/access query results (maintained internally)</param>
		/// <param name="start">The one-based index of the first item to retrieve (e.g. 1 to start at the beginning of the result set).</param>
		/// <param name="length">The maximum number of Search Containers to retrieve.</param>
		/// <returns>Query results DTO representing the collection of Search Containers that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<SearchContainerQueryResultSet> QuerySubsetAsync(int workspaceArtifactID, string queryToken, int start, int length);

		/// <summary>
		/// Retrieves a Search Container's attribute values from the server.
		/// </summary>
		/// <param name="searchContainerArtifactID">The ID of the Search Container whose values are to be read.</param>
		/// <returns>An SearchContainer object representing the requested Search Container's attribute values.</returns>
		Task<SearchContainer> ReadSingleAsync(int workspaceArtifactID, int searchContainerArtifactID);

		/// <summary>
		/// Gets the search containers items
		/// </summary>
		/// <param name="searchContainer">The workspace and the search container</param>
		/// <returns>Returns the container items</returns>
		Task<SearchContainerItemCollection> GetSearchContainerItemsAsync(int workspaceArtifactID, SearchContainerRef searchContainer);

		/// <summary>
		/// Gets the child search containers
		/// </summary>
		/// <param name="searchContainer">The workspace and the search container</param>
		/// <returns>Returns the container items</returns>
		Task<SearchContainerItemCollection> GetChildSearchContainersAsync(int workspaceArtifactID, SearchContainerRef searchContainer);

		/// <summary>
		/// Gets the search container and all children expanded with the given expanded node list
		/// </summary>
		Task<SearchContainerItemCollection> GetSearchContainerTreeAsync(int workspaceArtifactID, List<int> expandedNodes);

		/// <summary>
		/// Gets the search containers items
		/// </summary>
		Task<SearchContainerItemCollection> GetSearchContainerTreeAsync(int workspaceArtifactID, List<int> expandedNodes, int? selectedNode);

		/// <summary>
		/// Gets the filtered search container tree
		/// </summary>
		Task<SearchContainerItemCollection> GetFilteredSearchContainerTreeAsync(int workspaceArtifactId, string searchCondition);

        /// <summary>
        /// Gets the filtered search container tree using a SearchContainerTreeFilter object
        /// </summary>
        Task<SearchContainerItemCollection> GetFilteredWithAdvancedOptionsSearchContainerTreeAsync(int workspaceArtifactID, DataContracts.DTOs.Search.SearchContainerTreeFilter filter);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		/// <param name="destinationContainerID">The container to move the object to.</param>
		/// <param name="artifactID">The object to move.</param>
		Task<SearchContainerMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		/// <param name="cancel">Token to cancel the move</param>
		Task<SearchContainerMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, CancellationToken cancel);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		Task<SearchContainerMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, IProgress<MoveProcessStateProgress> progress);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		/// <param name="cancel">Token to cancel the move</param>
		Task<SearchContainerMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, CancellationToken cancel, IProgress<MoveProcessStateProgress> progress);

		/// <summary>
		/// Gets the advanced search view info in this workspace
		/// </summary>
		Task<AdvancedSearchViewInfo> GetAdvancedSearchViewInfoAsync(int workspaceArtifactID);

		/// <summary>
		/// Gets the unique owners
		/// </summary>
		Task<List<UserRef>> GetAdvancedSearchViewUniqueOwnersAsync(int workspaceArtifactID);

		/// <summary>
		/// Gets the unique created by users
		/// </summary>
		Task<List<UserRef>> GetAdvancedSearchViewUniqueCreatedByAsync(int workspaceArtifactID);

		/// <summary>
		/// Gets the unique modified by users
		/// </summary>
		Task<List<UserRef>> GetAdvancedSearchViewUniqueModifiedByAsync(int workspaceArtifactID);
	}
}
