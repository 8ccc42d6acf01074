namespace Relativity.Services.Search
{
	using System;
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.DataContracts.DTOs;
	using Relativity.Services.Field;
	using Relativity.Services.Objects.DataContracts;
	using Relativity.Services.SearchIndex;
	using Relativity.Services.User;

	[WebService("dtSearch Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IdtSearchManager : IDisposable
    {
        /// <summary>
        /// Creates a new dtSearch Saved Search.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace to create this Saved Search in.</param>
        /// <param name="searchDTO">The dtSearch SavedSearch DTO object containing Saved Search properties to set.</param>
        /// <returns>The artifact id of the saved search that was created.</returns>
        Task<int> CreateSingleAsync(int workspaceArtifactID, dtSearch searchDTO);

        /// <summary>
        /// Reads a single dtSearch Saved Search of the specified artifact id.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace to read this Saved Search from.</param>
        /// <param name="searchArtifactID">The artifact identifier of the saved search to read from.</param>
        /// <returns>A dtSearch SavedSearch DTO object containing all Saved Search properties of the requested Saved Search.</returns>
        Task<dtSearch> ReadSingleAsync(int workspaceArtifactID, int searchArtifactID);

        /// <summary>
        /// Updates a single dtSearch Saved Search.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace to update this Saved Search in.</param>
        /// <param name="searchDTO">The dtSearch SavedSearch DTO object containing Saved Search properties to update.</param>
        /// <returns>A Task containing no value.</returns>
        Task UpdateSingleAsync(int workspaceArtifactID, dtSearch searchDTO);

        /// <summary>
        /// Moves the Saved Search to another folder.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace containing the item.</param>
        /// <param name="artifactID">The unique identifier of the item being moved.</param>
        /// <param name="destinationContainerID">The unique identifier of the workspace destination container.</param>
        /// <returns>The result of the move operation containing the state of the move process.</returns>
        Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID);

        /// <summary>
        /// Moves the Saved Search to another folder.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace containing the item.</param>
        /// <param name="artifactID">The unique identifier of the item being moved.</param>
        /// <param name="destinationContainerID">The unique identifier of the workspace destination container.</param>
        /// <param name="cancel">The cancellation token controlling when to cancel the move operation.</param>
        /// <returns>The result of the move operation containing the state of the move process.</returns>
        Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, CancellationToken cancel);

        /// <summary>
        /// Moves the Saved Search to another folder.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace containing the item.</param>
        /// <param name="artifactID">The unique identifier of the item being moved.</param>
        /// <param name="destinationContainerID">The unique identifier of the workspace destination container.</param>
        /// <param name="progress">The progress instance to post <see cref="MoveProcessStateProgress"/> on to monitor the progress of the move.</param>
        /// <returns>The result of the move operation containing the state of the move process.</returns>
        Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, IProgress<MoveProcessStateProgress> progress);

        /// <summary>
        /// Moves the Saved Search to another folder.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace containing the item.</param>
        /// <param name="artifactID">The unique identifier of the item being moved.</param>
        /// <param name="destinationContainerID">The unique identifier of the workspace destination container.</param>
        /// <param name="cancel">The cancellation token controlling when to cancel the move operation.</param>
        /// <param name="progress">The progress instance to post <see cref="MoveProcessStateProgress"/> on to monitor the progress of the move.</param>
        /// <returns>The result of the move operation containing the state of the move process.</returns>
        Task<SavedSearchMoveResultSet> MoveAsync(int workspaceArtifactID, int artifactID, int destinationContainerID, CancellationToken cancel, IProgress<MoveProcessStateProgress> progress);

        /// <summary>
        /// Deletes the Saved Search.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace containing the saved search.</param>
        /// <param name="searchArtifactID">The unique identifier of the saved search.</param>
        /// <returns>A Task containing no value.</returns>
        Task DeleteSingleAsync(int workspaceArtifactID, int searchArtifactID);

        /// <summary>
        /// Copies the Saved Search.
        /// </summary>
        /// <param name="workspaceArtifactID">The unique identifier of the workspace containing the saved search.</param>
        /// <param name="searchArtifactID">The unique identifier of the saved search.</param>
        /// <returns>The saved search reference.</returns>
        Task<SavedSearchRef> CopySingleAsync(int workspaceArtifactID, int searchArtifactID);

        /// <summary>
        /// Returns a subset of a previously executed dtSearch query result set.
        /// </summary>
        /// <param name="workspaceArtifactID">The workspace ID.</param>
        /// <param name="queryToken">The query token of the search results.</param>
        /// <param name="start">The index of the first item to be returned.</param>
        /// <param name="length">The number of items to return.</param>
        Task<dtSearchQueryResultSet> QuerySubsetAsync(
            int workspaceArtifactID,
            string queryToken,
            int start,
            int length);

        /// <summary>
        /// Executes a dtSearch query.
        /// </summary>
        /// <param name="workspaceArtifactID">The workspace ID.</param>
        /// <param name="query">The dtSearchQuery query object.</param>
        /// <returns>A <see cref="dtSearchQueryResultSet"/> object, containing zero or more dtSearch query results. Will return null if query.Search is false.</returns>
        Task<dtSearchQueryResultSet> QueryAsync(int workspaceArtifactID, Query query);

        /// <summary>
        /// Executes a dtSearch query.
        /// </summary>
        /// <param name="workspaceArtifactID">The workspace ID.</param>
        /// <param name="query">The dtSearchQuery query object.</param>
        /// <param name="length">The number of items to return.</param>
        /// <returns>A <see cref="dtSearchQueryResultSet"/> object, containing zero or more dtSearch query results. Will return null if query.Search is false.</returns>
        Task<dtSearchQueryResultSet> QueryAsync(int workspaceArtifactID, Query query, int length);

        /// <summary>
        /// Retrieves searcher owners.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <returns>list of user refs</returns>
        Task<List<UserRef>> GetSearchOwnersAsync(int workspaceArtifactID);

        /// <summary>
        /// Retrieves file type names.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <returns>list of field refs</returns>
        Task<List<Relativity.Services.Field.FieldRef>> GetSearchIncludesAsync(int workspaceArtifactID);

        /// <summary>
        /// Retrieves all available indexes.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <returns>list of search index refs</returns>
        Task<List<Relativity.Services.SearchIndex.SearchIndexRef>> GetSearchIndexesAsync(int workspaceArtifactID);

        /// <summary>
        /// Retrieves fields and assigns default field.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <param name="artifactTypeID">Given root object's artifact type ID</param>
        /// <returns>Search result view fields.</returns>
        /// <exception cref="AccessDeniedException">Thrown when the user has insufficient permissions to perform the operation.</exception>
        Task<SearchResultViewFields> GetFieldsForSearchResultViewAsync(int workspaceArtifactID, int artifactTypeID);

        /// <summary>
        /// Retrieves fields and assigns default field.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <param name="artifactTypeID">Given root object's artifact type ID</param>
        /// <param name="searchArtifactID">Given saved search artifact id</param>
        /// <returns>Search result view fields.</returns>
        /// <exception cref="AccessDeniedException">Thrown when the user has insufficient permissions to perform the operation.</exception>
        Task<SearchResultViewFields> GetFieldsForSearchResultViewAsync(
            int workspaceArtifactID,
            int artifactTypeID,
            int searchArtifactID);

        /// <summary>
        /// Retrieves a list of object type fields.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <param name="field">Given field</param>
        /// <param name="artifactTypeID">Given root object's artifact type ID</param>
        /// <returns>list of field refs</returns>
        /// <exception cref="AccessDeniedException">Thrown when the user has insufficient permissions to perform the operation.</exception>
        Task<List<Relativity.Services.Field.FieldRef>> GetFieldsForObjectCriteriaCollectionAsync(
            int workspaceArtifactID,
            Relativity.Services.Field.FieldRef field,
            int artifactTypeID);

        /// <summary>
        /// Retrieves a list of ObjectCriteria, SingleObjectCriteria and TextCriteria fields.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <param name="artifactTypeID">Given root object's artifact type ID</param>
        /// <returns>list of field refs</returns>
        /// <exception cref="AccessDeniedException">Thrown when the user has insufficient permissions to perform the operation.</exception>
        Task<List<Relativity.Services.Field.FieldRef>> GetFieldsForCriteriaConditionAsync(int workspaceArtifactID, int artifactTypeID);

        /// <summary>
        /// Retrieves an emailTo link for the saved search
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <param name="searchArtifactID">Given saved search artifact id</param>
        /// <returns>string url for the search</returns>
        Task<string> GetEmailToLinkUrlAsync(int workspaceArtifactID, int searchArtifactID);

        /// <summary>
        /// Retrieves a list of Saved Searches referenced within a given Saved Search.
        /// </summary>
        /// <param name="workspaceArtifactID">Given workspace ArtifactID</param>
        /// <param name="searchArtifactID">Given saved search artifact id</param>
        /// <returns>list of referenced saved search artifact ids</returns>
        Task<List<int>> GetReferencedSavedSearchesAsync(int workspaceArtifactID, int searchArtifactID);

        /// <summary>
        /// Gets the details of to whom a saved search is shared with.
        /// </summary>
        /// <param name="workspaceArtifactID">The workspace artifact id of the search.</param>
        /// <param name="artifactID">The artifact id of the search.</param>
        /// <param name="ancestorArtifactIDs">Artifact ID list of ancestors of the search.</param>
        /// <returns>Umbrella for mixed data.</returns>
        Task<SearchAccessStatus> GetAccessStatusAsync(int workspaceArtifactID, int artifactID, List<int> ancestorArtifactIDs);

        /// <summary>
	    /// Dictionary Search
	    /// </summary>
	    Task<WordListDictionaryResponse> GetDictionarySearchResultsAsync(int workspaceArtifactID, int searchProviderID, string searchRequest, string fuzzinessLevel, bool enableStemming, IEnumerable<WordListFieldCondition> conditions, WordListSort sort, int start, int length);
	}
}
