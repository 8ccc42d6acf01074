/*
 * Declares the Kepler web service contract for creating, reading, updating and deleting
 * workspaces, and for looking up eligible resource pools, clients, groups, matters, saved
 * searches, templates and related options, all under the "workspace" route prefix. Read, update
 * and delete take the workspace ID from the URL, while create posts to the bare prefix. The query
 * methods share one shape: a QueryRequest plus start and length, with any IDs the route names,
 * returning a QueryResultSlim. Several calls come in groups of overloads that add a
 * CancellationToken, an IProgress<ProgressReport>, or both, and every overload in a group keeps
 * the same verb and route. Extending IDisposable gives every implementation a Dispose method.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Kepler.Services;
using Relativity.Services.DataContracts.DTOs;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.Interfaces.Workspace.Models;
using Relativity.Services.Objects.DataContracts;

namespace Relativity.Services.Interfaces.Workspace
{
	/// <summary>
	/// Provides CRUD operations for workspaces.
	/// </summary>
	[WebService("Workspace Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace")]
	public interface IWorkspaceManager : IDisposable
	{
		/// <summary>
		/// POST to the bare prefix, so the URL is just workspace with no ID segment.
		/// </summary>
		[HttpPost, Route("")]
		Task<Workspace.Models.WorkspaceResponse> CreateAsync(Workspace.Models.WorkspaceRequest workspaceRequest);

		/// <summary>
		/// The :int constraint makes workspace/7 match here, while literal routes such as
		/// workspace/meta or workspace/eligible-statuses go to their own methods.
		/// </summary>
		[HttpGet, Route("{workspaceID:int}")]
		Task<WorkspaceResponse> ReadAsync(int workspaceID);

		/// <summary>
		/// Two extra :bool segments, e.g. workspace/7/true/false, select this overload over the
		/// one-argument ReadAsync.
		/// </summary>
		[HttpGet, Route("{workspaceID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<WorkspaceResponse> ReadAsync(int workspaceID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Both UpdateAsync overloads share PUT workspace/{workspaceID}; lastModifiedOn has no
		/// segment in the template.
		/// </summary>
		[HttpPut, Route("{workspaceID:int}")]
		Task<WorkspaceResponse> UpdateAsync(int workspaceID, WorkspaceRequest workspaceRequest);
		[HttpPut, Route("{workspaceID:int}")]
		Task<WorkspaceResponse> UpdateAsync(int workspaceID, WorkspaceRequest workspaceRequest, DateTime lastModifiedOn);
		#region Async and Progress Overload Methods 
		/// <summary>
		/// The cancellation and progress overloads of CreateAsync and DeleteAsync reuse the verb
		/// and route of their plain forms; those parameters add no URL segments.
		/// </summary>
		[HttpPost, Route("")]
		Task<WorkspaceResponse> CreateAsync(WorkspaceRequest workspaceRequest, IProgress<ProgressReport> progress);
		[HttpPost, Route("")]
		Task<WorkspaceResponse> CreateAsync(WorkspaceRequest workspaceRequest, CancellationToken cancel);
		[HttpPost, Route("")]
		Task<WorkspaceResponse> CreateAsync(WorkspaceRequest workspaceRequest, CancellationToken cancel, IProgress<ProgressReport> progress);
		/// <summary>
		/// Returns a Task with no result value, so callers only await completion.
		/// </summary>
		[HttpDelete, Route("{workspaceID:int}")]
		Task DeleteAsync(int workspaceID);
		[HttpDelete, Route("{workspaceID:int}")]
		Task DeleteAsync(int workspaceID, IProgress<ProgressReport> progress);
		[HttpDelete, Route("{workspaceID:int}")]
		Task DeleteAsync(int workspaceID, CancellationToken cancel);
		[HttpDelete, Route("{workspaceID:int}")]
		Task DeleteAsync(int workspaceID, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion
		/// <summary>
		/// A literal segment; the :int constraint on the ID routes keeps "meta" from matching them.
		/// </summary>
		[HttpGet, Route("meta")]
		Task<Meta> GetMetaAsync();
		[HttpGet, Route("default-download-handler-url")]
		Task<string> GetDefaultDownloadHandlerURLAsync();

		/// <summary>
		/// Query all workspaces accessible by the groupID supplied
		/// </summary>
		[HttpPost, Route("query-by-group/{groupID:int}")]
		Task<QueryResultSlim> QueryWorkspaceByGroupAsync(QueryRequest request, int start, int length, int groupID);
		#region Async and Progress Overload Methods 
		/// <summary>
		/// groupID comes from the URL, e.g. query-by-group/12, while request, start and length are
		/// not in the template; each overload here keeps that route.
		/// </summary>
		[HttpPost, Route("query-by-group/{groupID:int}")]
		Task<QueryResultSlim> QueryWorkspaceByGroupAsync(QueryRequest request, int start, int length, int groupID, IProgress<ProgressReport> progress);
		[HttpPost, Route("query-by-group/{groupID:int}")]
		Task<QueryResultSlim> QueryWorkspaceByGroupAsync(QueryRequest request, int start, int length, int groupID, CancellationToken cancel);
		[HttpPost, Route("query-by-group/{groupID:int}")]
		Task<QueryResultSlim> QueryWorkspaceByGroupAsync(QueryRequest request, int start, int length, int groupID, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion

		/// <summary>
		/// Takes no arguments; the lookups below that take a resourcePoolID nest under one pool's
		/// segment of this route.
		/// </summary>
		[HttpGet, Route("eligible-resource-pools")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleResourcePoolsAsync();

		/// <summary>
		/// The pool ID is a URL segment, e.g. eligible-resource-pools/3/eligible-file-repositories.
		/// Cache locations, SQL servers and both credential lookups below follow the same pattern.
		/// </summary>
		[HttpGet, Route("eligible-resource-pools/{resourcePoolID:int}/eligible-file-repositories")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleFileRepositoriesAsync(int resourcePoolID);

		[HttpGet, Route("eligible-resource-pools/{resourcePoolID:int}/eligible-cache-locations")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleCacheLocationsAsync(int resourcePoolID);

		[HttpGet, Route("eligible-resource-pools/{resourcePoolID:int}/eligible-sql-servers")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleSqlServersAsync(int resourcePoolID);

		[HttpGet, Route("eligible-resource-pools/{resourcePoolID:int}/eligible-azure-credentials")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleAzureCredentialsAsync(int resourcePoolID);
		[HttpGet, Route("eligible-resource-pools/{resourcePoolID:int}/eligible-azure-file-system-credentials")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleAzureFileSystemCredentialsAsync(int resourcePoolID);
		
		/// <summary>
		/// The route holds no ID, so only the query, start and length shape the request; its
		/// overloads below keep the same POST route.
		/// </summary>
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClientsAsync(QueryRequest request, int start, int length);
		#region Async and Progress Overload Methods 
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClientsAsync(QueryRequest request, int start, int length, IProgress<ProgressReport> progress);
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClientsAsync(QueryRequest request, int start, int length, CancellationToken cancel);
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryEligibleClientsAsync(QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion

		/// <summary>
		/// Same shape as QueryEligibleClientsAsync, with only the literal route segment differing.
		/// </summary>
		[HttpPost, Route("query-eligible-groups")]
		Task<QueryResultSlim> QueryEligibleGroupsAsync(QueryRequest request, int start, int length);
		#region Async and Progress Overload Methods 
		[HttpPost, Route("query-eligible-groups")]
		Task<QueryResultSlim> QueryEligibleGroupsAsync(QueryRequest request, int start, int length, IProgress<ProgressReport> progress);
		[HttpPost, Route("query-eligible-groups")]
		Task<QueryResultSlim> QueryEligibleGroupsAsync(QueryRequest request, int start, int length, CancellationToken cancel);
		[HttpPost, Route("query-eligible-groups")]
		Task<QueryResultSlim> QueryEligibleGroupsAsync(QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion

		[HttpPost, Route("query-eligible-matters")]
		Task<QueryResultSlim> QueryEligibleMattersAsync(QueryRequest request, int start, int length);
		#region Async and Progress Overload Methods 
		[HttpPost, Route("query-eligible-matters")]
		Task<QueryResultSlim> QueryEligibleMattersAsync(QueryRequest request, int start, int length, IProgress<ProgressReport> progress);
		[HttpPost, Route("query-eligible-matters")]
		Task<QueryResultSlim> QueryEligibleMattersAsync(QueryRequest request, int start, int length, CancellationToken cancel);
		[HttpPost, Route("query-eligible-matters")]
		Task<QueryResultSlim> QueryEligibleMattersAsync(QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion

		/// <summary>
		/// Unlike the other eligible queries, this one sits under a workspace ID segment, e.g.
		/// workspace/9/query-eligible-saved-searches. workspaceID is the last parameter even though
		/// it leads the route.
		/// </summary>
		[HttpPost, Route("{workspaceID:int}/query-eligible-saved-searches")]
		Task<QueryResultSlim> QueryEligibleSavedSearchesAsync(QueryRequest request, int start, int length, int workspaceID);
		#region Async and Progress Overload Methods 
		[HttpPost, Route("{workspaceID:int}/query-eligible-saved-searches")]
		Task<QueryResultSlim> QueryEligibleSavedSearchesAsync(QueryRequest request, int start, int length, int workspaceID, IProgress<ProgressReport> progress);
		[HttpPost, Route("{workspaceID:int}/query-eligible-saved-searches")]
		Task<QueryResultSlim> QueryEligibleSavedSearchesAsync(QueryRequest request, int start, int length, int workspaceID, CancellationToken cancel);
		[HttpPost, Route("{workspaceID:int}/query-eligible-saved-searches")]
		Task<QueryResultSlim> QueryEligibleSavedSearchesAsync(QueryRequest request, int start, int length, int workspaceID, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion

		[HttpPost, Route("query-eligible-templates")]
		Task<QueryResultSlim> QueryEligibleTemplatesAsync(QueryRequest request, int start, int length);
		#region Async and Progress Overload Methods 
		[HttpPost, Route("query-eligible-templates")]
		Task<QueryResultSlim> QueryEligibleTemplatesAsync(QueryRequest request, int start, int length, IProgress<ProgressReport> progress);
		[HttpPost, Route("query-eligible-templates")]
		Task<QueryResultSlim> QueryEligibleTemplatesAsync(QueryRequest request, int start, int length, CancellationToken cancel);
		[HttpPost, Route("query-eligible-templates")]
		Task<QueryResultSlim> QueryEligibleTemplatesAsync(QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		#endregion

		/// <summary>
		/// Returns a SqlFullTextLanguageOptions object rather than the list of
		/// DisplayableObjectIdentifier entries that the other eligible lookups return.
		/// </summary>
		[HttpGet, Route("eligible-sql-full-text-languages")]
		Task<SqlFullTextLanguageOptions> GetEligibleSqlFullTextLanguagesAsync();
		
		[HttpGet, Route("eligible-statuses")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleStatusesAsync();

		/// <summary>
		/// A POST carrying only the workspace ID in its route; the returned Task yields no value.
		/// </summary>
		[HttpPost, Route("{workspaceID:int}/retry-failed-create-event-handlers")]
		Task RetryFailedCreateEventHandlersAsync(int workspaceID);
		
		/// <summary>
		/// Retrieves a summary of the workspace
		/// </summary>
		[HttpGet, Route("{workspaceID:int}/summary")]
		Task<WorkspaceSummary> GetWorkspaceSummaryAsync(int workspaceID);
		
		/// <summary>
		/// Like RetryFailedCreateEventHandlersAsync, this POST takes only the workspace ID from its
		/// route and yields no value.
		/// </summary>
		[HttpPost, Route("{workspaceID:int}/move-to-cold-storage")]
		Task MoveToColdStorageAsync(int workspaceID);
	}
}
