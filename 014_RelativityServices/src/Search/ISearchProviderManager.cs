namespace Relativity.Services.Search
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.DataContracts.DTOs;

	/// <summary>
	/// Search Provider Manager service.
	/// </summary>
	[WebService("Search Provider Manager")]
	[ServiceAudience(Audience.Private)]
	public interface ISearchProviderManager : IDisposable
    {
        /// <summary>
        /// Returns all active HTML Search providers for a given artifact type.
        /// </summary>
        /// <param name="workspaceId">The unique identifier of the workspace containing the artifact types.</param>
        /// <param name="artifactTypeId">The unique identifier of the artifact type for which to search.</param>
        /// <param name="useAdvancedSearch">Optional boolean to indicate whether to return all Analytics HTML Providers.</param>
        /// <returns>Collection of <see cref="SearchProviderResultSet"/>.</returns>
        Task<SearchProviderResultSet> GetActiveHtmlSearchProvidersAsync(int workspaceId, int artifactTypeId, bool useAdvancedSearch);

        /// <summary>
        /// Returns all active HTML Search providers for a given artifact type.
        /// </summary>
        /// <param name="workspaceId">The unique identifier of the workspace containing the artifact types.</param>
        /// <param name="artifactTypeId">The unique identifier of the artifact type for which to search.</param>
        /// <param name="useAdvancedSearch">Optional boolean to indicate whether to return all Analytics HTML Providers.</param>
        /// <param name="cancellationToken">The <see cref="CancellationToken"/> monitor for cancellation requests.</param>
        /// <returns>Collection of <see cref="SearchProviderResultSet"/>.</returns>
        Task<SearchProviderResultSet> GetActiveHtmlSearchProvidersAsync(int workspaceId, int artifactTypeId, bool useAdvancedSearch, CancellationToken cancellationToken);

        /// <summary>
        /// Returns all active HTML Search providers for a given artifact type.
        /// </summary>
        /// <param name="workspaceId">The unique identifier of the workspace containing the artifact types.</param>
        /// <param name="artifactTypeId">The unique identifier of the artifact type for which to search.</param>
        /// <param name="useAdvancedSearch">Optional boolean to indicate whether to return all Analytics HTML Providers.</param>
        /// <param name="progress">The <see cref="IProgress{ProgressReport}"/> instance for tracking progress.</param>
        /// <returns>Collection of <see cref="SearchProviderResultSet"/>.</returns>
        Task<SearchProviderResultSet> GetActiveHtmlSearchProvidersAsync(int workspaceId, int artifactTypeId, bool useAdvancedSearch, IProgress<ProgressReport> progress);

        /// <summary>
        /// Returns all active HTML Search providers for a given artifact type.
        /// </summary>
        /// <param name="workspaceId">The unique identifier of the workspace containing the artifact types.</param>
        /// <param name="artifactTypeId">The unique identifier of the artifact type for which to search.</param>
        /// <param name="useAdvancedSearch">Optional boolean to indicate whether to return all Analytics HTML Providers.</param>
        /// <param name="cancellationToken">The <see cref="CancellationToken"/> monitor for cancellation requests.</param>
        /// <param name="progress">The <see cref="IProgress{ProgressReport}"/> instance for tracking progress.</param>
        /// <returns>Collection of <see cref="SearchProviderResultSet"/>.</returns>
        Task<SearchProviderResultSet> GetActiveHtmlSearchProvidersAsync(int workspaceId, int artifactTypeId, bool useAdvancedSearch, CancellationToken cancellationToken, IProgress<ProgressReport> progress);
	}
}
