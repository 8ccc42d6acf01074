using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Services.Field;
using Relativity.Services.SearchIndex;
using Relativity.Services.Objects.DataContracts;
using Relativity.Kepler.Services;

namespace Relativity.Services.Search
{
	/// <summary>
	/// Provides methods for managing Keyword Search objects.
	/// </summary>
	[WebService("Keyword Search Manager")]
	[ServiceAudience(Audience.Public)]
	public interface IKeywordSearchManager : System.IDisposable
	{
		/// <summary>
		/// Creates a single Keyword Search given an KeywordSearch object.
		/// </summary>
		/// <param name="searchDTO">The Search object to use in creating the search.</param>
		/// <returns>Artifact ID of the newly created Search</returns>
		Task<int> CreateSingleAsync(int workspaceArtifactID, KeywordSearch searchDTO);

		/// <summary>
		/// Retrieves an Keyword Search's attribute values from the server.
		/// </summary>
		/// <param name="searchArtifactID">The ID of the Search whose values are to be read.</param>
		/// <returns>An KeywordSearch object representing the requested Search's attribute values.</returns>
		Task<KeywordSearch> ReadSingleAsync(int workspaceArtifactID, int searchArtifactID);
		
		/// <summary>
		/// Updates a single Keyword Search from the Relativity application.
		/// </summary>
		/// <param name="searchDTO">The complete attribute values to be assigned to the Search object.</param>
		Task UpdateSingleAsync(int workspaceArtifactID, KeywordSearch searchDTO);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		/// <param name="artifactID">The object to move.</param>
		/// <param name="destinationContainerID">The container to move the object to.</param>
		Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, CancellationToken cancel);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, IProgress<MoveProcessStateProgress> progress);

		/// <summary>
		/// Move a single object to a container
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, CancellationToken cancel, IProgress<MoveProcessStateProgress> progress);

		/// <summary>
		/// Deletes a single Keyword Search from the Relativity application.
		/// </summary>
		/// <param name="searchArtifactID">The ID of the Search to delete.</param>
		Task DeleteSingleAsync(int workspaceArtifactID, int searchArtifactID);

		/// <summary>
		/// Copies a single Keyword Search from the Relativity application.
		/// </summary>
		/// <param name="searchArtifactID">The ID of the Search to copy.</param>
		Task<SavedSearchRef> CopySingleAsync(int workspaceArtifactID, int searchArtifactID);

		/// <summary>
		/// Begins a query that returns a data transfer object (DTO) representing the Keyword Search's attribute values, for each Keyword Search that meets the search criteria.
		/// </summary>
		/// <param name="query">The query to execute.</param>
		/// <returns>Query results DTO representing the collection of Keyword Searches that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<KeywordSearchQueryResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query);

		/// <summary>
		/// 	Begins a query that returns a data transfer object (DTO) representing the Keyword Search's attribute values, for each Keyword Search that meets the search criteria.
		/// </summary>
		/// <param name="query">The query to execute.</param>
		/// <param name="length">The maximum number of the Keyword Searches found to return at one time.</param>
		/// <returns>Query results DTO representing the collection of Keyword Searches that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<KeywordSearchQueryResultSet> QueryAsync(int workspaceArtifactID, Relativity.Services.Query query, int length);

		/// <summary>
		/// Retrieves the next set of Keyword Search search results for an existing search query.
		/// </summary>
		/// <param name="queryToken">The token used to identify/access query results (maintained internally)</param>
		/// <param name="start">The one-based index of the first item to retrieve (e.g. 1 to start at the beginning of the result set).</param>
		/// <param name="length">The maximum number of Keyword Searches to retrieve.</param>
		/// <returns>Query results DTO representing the collection of Keyword Searches that meet the query criteria as well as the token to be used in retrieving subsequent sets of results.</returns>
		Task<KeywordSearchQueryResultSet> QuerySubsetAsync(int workspaceArtifactID, string queryToken, int start, int length);

		/// <summary>
		/// Gets owners
		/// </summary>
		Task<List<Relativity.Services.User.UserRef>> GetSearchOwnersAsync(int workspaceArtifactID);

		/// <summary>
		/// Gets includes
		/// </summary>
		Task<List<Relativity.Services.Field.FieldRef>> GetSearchIncludesAsync(int workspaceArtifactID);

		/// <summary>
		/// Gets fields for the search result view fields box.
		/// </summary>
		Task<SearchResultViewFields> GetFieldsForSearchResultViewAsync(int workspaceArtifactID, int artifactTypeID);

		/// <summary>
		/// Gets fields for the search result view fields box.
		/// </summary>
		Task<SearchResultViewFields> GetFieldsForSearchResultViewAsync(int workspaceArtifactID, int artifactTypeID, int searchArtifactID);
		
		/// <summary>
		/// Gets fields for the check list box object criteria
		/// </summary>
		Task<List<Relativity.Services.Field.FieldRef>> GetFieldsForObjectCriteriaCollectionAsync(int workspaceArtifactID, Relativity.Services.Field.FieldRef field, int artifactTypeID);

		/// <summary>
		/// Gets fields for the criteria condition field names
		/// </summary>
		Task<List<Relativity.Services.Field.FieldRef>> GetFieldsForCriteriaConditionAsync(int workspaceArtifactID, int artifactTypeID);

		/// <summary>
		/// Gets the email to link url for the search
		/// </summary>
		Task<string> GetEmailToLinkUrlAsync(int workspaceArtifactID, int searchArtifactID);

		/// <summary>
		/// Gets the referenced saved searches from
		/// </summary>
		Task<List<int>> GetReferencedSavedSearchesAsync(int workspaceArtifactID, int searchArtifactID);

		/// <summary>
		/// Gets the access status for a search
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace Id where the search is</param>
		/// <param name="artifactID">The artifact Id for the search</param>
		/// <param name="ancestorArtifactIDs">The ancestor Ids for the search</param>
		/// <returns>Returns the search access status</returns>
		Task<SearchAccessStatus> GetAccessStatusAsync(int workspaceArtifactID, int artifactID, List<int> ancestorArtifactIDs);

		/// <summary>
		/// Gets the access status for a search
		/// </summary>
		/// <param name="workspaceArtifactID">The workspace Id where the search is</param>
		/// <param name="artifactID">The artifact Id for the search</param>
		/// <returns>Returns the search access status</returns>
		Task<SearchAccessStatus> GetAccessStatusAsync(int workspaceArtifactID, int artifactID);
	}
}
