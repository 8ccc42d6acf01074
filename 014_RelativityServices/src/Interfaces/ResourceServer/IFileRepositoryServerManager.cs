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
	/// Interface for the File Repository Server Manager.
	/// </summary>
	[WebService("File Repository Server Manager")]
	[ServiceAudience(Audience.Public)]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716: Identifiers should not match keywords", MessageId = "Interface", Justification = "More opinionated usage in documentation in future.")]
	[RoutePrefix("workspace/-1/file-repository-servers")]
	public interface IFileRepositoryServerManager : IDisposable
	{
		/// <summary>
		/// Creates a new resource server given the specified file repository server request.
		/// </summary>
		/// <param name="request">The file repository server request for creation of a new file repository server.</param>
		/// <returns>Returns an instance of <see cref="FileRepositoryServerResponse"/>.</returns>
		[HttpPost, Route("")]
		Task<FileRepositoryServerResponse> CreateAsync(FileRepositoryServerRequest request);

		/// <summary>
		/// Reads the specified file repository server by server ID.
		/// </summary>
		/// <param name="serverID">The file repository server identifier.</param>
		/// <returns>Returns an instance of <see cref="FileRepositoryServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}")]
		Task<FileRepositoryServerResponse> ReadAsync(int serverID);

		/// <summary>
		/// Reads the specified file repository server by server ID.
		/// </summary>
		/// <param name="serverID">The file repository server identifier.</param>
		/// <param name="includeMetadata">if true, include metadata; otherwise exclude.</param>
		/// <param name="includeActions">if true, include actions; otherwise exclude; available only if metadata is requested.</param>
		/// <returns>Returns an instance of <see cref="FileRepositoryServerResponse"/>.</returns>
		[HttpGet, Route("{serverID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<FileRepositoryServerResponse> ReadAsync(int serverID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates the specified file repository server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The file repository server identifier.</param>
		/// <param name="request">The file repository server request to use for update.</param>
		/// <returns>Returns an instance of <see cref="FileRepositoryServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<FileRepositoryServerResponse> UpdateAsync(int serverID, FileRepositoryServerRequest request);

		/// <summary>
		/// Updates the specified file repository server given the specified server ID.
		/// </summary>
		/// <param name="serverID">The file repository server identifier.</param>
		/// <param name="request">The file repository server request to use for update.</param>
		/// <param name="lastModifiedOn">The last modified on.</param>
		/// <returns>Returns an instance of <see cref="FileRepositoryServerResponse"/>.</returns>
		[HttpPut, Route("{serverID:int}")]
		Task<FileRepositoryServerResponse> UpdateAsync(int serverID, FileRepositoryServerRequest request, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes the specified file repository server by server ID.
		/// </summary>
		/// <param name="serverID">The file repository server identifier.</param>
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
		/// Gets metadata of the FileRepositoryServer object type.
		/// </summary>
		/// <returns>Instance of <see cref="Meta"/> in response message.</returns>
		[HttpGet, Route("metadata")]
		Task<Meta> GetMetadataAsync();

		/// <summary>
		/// Determines whether the specified file repository server is the last visible server.
		/// </summary>
		/// <param name="serverID">The file repository server identifier.</param>
		/// <returns>True or false.</returns>
		[HttpGet, Route("{serverID:int}/is-last-visible-server")]
		Task<bool> IsLastVisibleServerAsync(int serverID);
	}
}
