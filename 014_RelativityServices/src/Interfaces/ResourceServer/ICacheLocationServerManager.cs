namespace Relativity.Services.Interfaces.ResourceServer
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.DataContracts.DTOs;
	using Relativity.Services.Interfaces.ResourceServer.Models;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Interface for the Cache Location Server Manager.
	/// </summary>
	[WebService("Cache Location Server Manager")]
	[ServiceAudience(Audience.Public)]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716: Identifiers should not match keywords", MessageId = "Interface", Justification = "More opinionated usage in documentation in future.")]
	[RoutePrefix("workspace/-1/cache-location-servers")]
	public interface ICacheLocationServerManager : IDisposable
	{
		/// <summary>
		/// Creates a new resource server given the specified cache location server request.
		/// </summary>
		/// <param name="request">The cache location server request for creation of a new cache location server.</param>
		/// <returns>Returns an instance of <see cref="CacheLocationServerResponse"/>.</returns>
		[HttpPost, Route("")]
		Task<CacheLocationServerResponse> CreateAsync(CacheLocationServerRequest request);

		/// <summary>
		/// Reads the specified cache location server by server ID.
		/// </summary>
		/// <param name="serverID">The cache location server identifier.</param>
		/// <returns>Returns an instance of <see cref="CacheLocationServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}")]
		Task<CacheLocationServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Reads the specified cache location server by server ID.
		/// </summary>
		/// <param name="serverID">The cache location server identifier.</param>
		/// <param name="includeMetadata">if true, include metadata; otherwise exclude.</param>
		/// <param name="includeActions">if true, include actions; otherwise exclude; available only if metadata is requested.</param>
		/// <returns>Returns an instance of <see cref="CacheLocationServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<CacheLocationServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates the specified cache location server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The cache location server identifier.</param>
		/// <param name="request">he cache location server request to use for update.</param>
		/// <returns>Returns an instance of <see cref="CacheLocationServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<CacheLocationServerResponse> UpdateAsync(int serverID, CacheLocationServerRequest request);

		/// <summary>
		/// Updates the specified cache location server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The cache location server identifier.</param>
		/// <param name="request">he cache location server request to use for update.</param>
		/// <param name="lastModifiedOn">The last modified on.</param>
		/// <returns>Returns an instance of <see cref="CacheLocationServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<CacheLocationServerResponse> UpdateAsync(int serverID, CacheLocationServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes the specified cache location server by server ID.
		/// </summary>
		/// <param name="serverID">The cache location server identifier.</param>
		/// <returns>Task.</returns>
		[HttpDelete, Route("{serverID:int}")]
		Task DeleteAsync(int serverID);

		/// <summary>
		/// Queries available file access credentials.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("query-eligible-file-access-credentials")]
		Task<QueryResultSlim> QueryEligibleFileAccessCredentialsAsync(QueryRequest request, int start, int length);
		
		/// <summary>
		/// Queries available file access credentials.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("query-eligible-file-access-credentials")]
		Task<QueryResultSlim> QueryEligibleFileAccessCredentialsAsync(QueryRequest request, int start, int length, IProgress<ProgressReport> progress);
		
		/// <summary>
		/// Queries available file access credentials.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("query-eligible-file-access-credentials")]
		Task<QueryResultSlim> QueryEligibleFileAccessCredentialsAsync(QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Gets metadata of the CacheLocationServer object type.
		/// </summary>
		/// <returns>Instance of <see cref="Meta"/> in response message.</returns>
		[HttpGet, Route("metadata")]
		Task<Meta> GetMetadataAsync();

		/// <summary>
		/// Determines whether the specified cache location server is the last visible server.
		/// </summary>
		/// <param name="serverID">The cache location server identifier.</param>
		/// <returns>True or false.</returns>
		[HttpGet, Route("{serverID:int}/is-last-visible-server")]
		Task<bool> IsLastVisibleServerAsync(int serverID);
	}
}
