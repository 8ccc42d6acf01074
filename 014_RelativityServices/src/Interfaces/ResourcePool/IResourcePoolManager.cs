namespace Relativity.Services.Interfaces.ResourcePool
{
	using System;
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.DataContracts.DTOs;
	using Relativity.Services.Interfaces.ResourcePool.Models;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Interface for the Resource Pool Manager.
	/// </summary>
	[WebService("Resource Pool Manager")]
	[ServiceAudience(Audience.Public)]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1716: Identifiers should not match keywords", MessageId = "Interface", Justification = "More opinionated usage in documentation in future.")]
	[RoutePrefix("workspace/-1/resource-pools")]
	public interface IResourcePoolManager : IDisposable
	{
		/// <summary>
		/// Creates a new resource pool given the specified resource pool request.
		/// </summary>
		/// <param name="resourcePoolRequest">The resource pool request.</param>
		/// <returns>Returns an instance of <see cref="ResourcePoolResponse"/>.</returns>
		[HttpPost, Route("")]
		Task<ResourcePoolResponse> CreateAsync(ResourcePoolRequest resourcePoolRequest);

		/// <summary>
		/// Reads the specified resource pool by ID.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <returns>Returns an instance of <see cref="ResourcePoolResponse"/>.</returns>
		[HttpGet, Route("{resourcePoolID:int}")]
		Task<ResourcePoolResponse> ReadAsync(int resourcePoolID);

		/// <summary>
		/// Reads the specified resource pool by ID.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="includeMetadata">if true, include metadata; otherwise exclude.</param>
		/// <param name="includeActions">if true, include actions; otherwise exclude; available only if metadata is requested.</param>
		/// <returns>Returns an instance of <see cref="ResourcePoolResponse"/>.</returns>
		[HttpGet, Route("{resourcePoolID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<ResourcePoolResponse> ReadAsync(int resourcePoolID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates the data for the specified resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourcePoolRequest">The resource pool request.</param>
		/// <returns>Returns an instance of <see cref="ResourcePoolResponse"/>.</returns>
		[HttpPut, Route("{resourcePoolID:int}")]
		Task<ResourcePoolResponse> UpdateAsync(int resourcePoolID, ResourcePoolRequest resourcePoolRequest);

		/// <summary>
		/// Updates the data for the specified resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourcePoolRequest">The resource pool request.</param>
		/// <param name="lastModifiedOn">The last modified on.</param>
		/// <returns>Returns an instance of <see cref="ResourcePoolResponse"/>.</returns>
		[HttpPut, Route("{resourcePoolID:int}")]
		Task<ResourcePoolResponse> UpdateAsync(int resourcePoolID, ResourcePoolRequest resourcePoolRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes the specified resource pool by ID.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <returns>Task.</returns>
		[HttpDelete, Route("{resourcePoolID:int}")]
		Task DeleteAsync(int resourcePoolID);
		
		/// <summary>
		/// Queries for resources (resource agent | clients | sql servers | folders) that are already associated with the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/query-associated")]
		Task<QueryResultSlim> QueryResourcesAsync(int resourcePoolID, string resourceType, QueryRequest request, int start, int length);

		/// <summary>
		/// Queries for resources (resource agent | clients | sql servers | folders) that are already associated with the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/query-associated")]
		Task<QueryResultSlim> QueryResourcesAsync(int resourcePoolID, string resourceType, QueryRequest request, int start, int length, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries for resources (resource agent | clients | sql servers | folders) that are already associated with the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/query-associated")]
		Task<QueryResultSlim> QueryResourcesAsync(int resourcePoolID, string resourceType, QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries for resources (resource agent | clients | sql servers | folders) that are eligible to be added to the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("{resourcePoolID:int}/query-eligible-{resourceType}-to-add")]
		Task<QueryResultSlim> QueryEligibleToAddResourcesAsync(int resourcePoolID, string resourceType, QueryRequest request, int start, int length);

		/// <summary>
		/// Queries for resources (resource agent | clients | sql servers | folders) that are eligible to be added to the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("{resourcePoolID:int}/query-eligible-{resourceType}-to-add")]
		Task<QueryResultSlim> QueryEligibleToAddResourcesAsync(int resourcePoolID, string resourceType, QueryRequest request, int start, int length, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries for resources (resource agent | clients | sql servers | folders) that are eligible to be added to the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("{resourcePoolID:int}/query-eligible-{resourceType}-to-add")]
		Task<QueryResultSlim> QueryEligibleToAddResourcesAsync(int resourcePoolID, string resourceType, QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		
		/// <summary>
		/// Queries available clients.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryClientsAsync(QueryRequest request, int start, int length);

		/// <summary>
		/// Queries available clients.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryClientsAsync(QueryRequest request, int start, int length, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries available clients.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The count of items to return.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Returns an instance of <see cref="QueryResultSlim"/>.</returns>
		[HttpPost, Route("query-eligible-clients")]
		Task<QueryResultSlim> QueryClientsAsync(QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Adds the given resources (resource agents | users | clients | sql servers | folders) to the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="resources">The resources.</param>
		/// <returns>Task.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/add")]
		Task AddResourcesAsync(int resourcePoolID, string resourceType, List<ObjectIdentifier> resources);
	
		/// <summary>
		/// Adds the given resources (resource agents | users | clients | sql servers | folders) to the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="resource">The resource.</param>
		/// <returns>Task.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/add")]
		Task AddResourcesAsync(int resourcePoolID, string resourceType, ObjectIdentifier resource);

		/// <summary>
		/// Removes the associated resources (resource agents | users | clients | sql servers | folders) from the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="resources">The resources.</param>
		/// <returns>Task.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/remove")]
		Task RemoveResourcesAsync(int resourcePoolID, string resourceType, List<ObjectIdentifier> resources);

		/// <summary>
		/// Removes the associated resources (resource agents | users | clients | sql servers | folders) from the given resource pool.
		/// </summary>
		/// <param name="resourcePoolID">The resource pool identifier.</param>
		/// <param name="resourceType">Type of the resource.</param>
		/// <param name="resource">The resource.</param>
		/// <returns>Task.</returns>
		[HttpPost, Route("{resourcePoolID:int}/{resourceType}/remove")]
		Task RemoveResourcesAsync(int resourcePoolID, string resourceType, ObjectIdentifier resource);

		/// <summary>
		/// Mass operation to add the given resource servers to the given resource pools.
		/// </summary>
		/// <param name="resourcePools">The resource pools.</param>
		/// <param name="resourceServers">The resource servers.</param>
		/// <returns>List of <see cref="MassOperationResult"/> objects per resource pool.</returns>
		[HttpPost, Route("mass-ops/add-servers")]
		Task<List<MassOperationResult>> MassAddResourceServersAsync(List<ObjectIdentifier> resourcePools, List<ObjectIdentifier> resourceServers);
		
		/// <summary>
		/// Mass operation to add the given resource servers to the given resource pools.
		/// </summary>
		/// <param name="resourcePools">The resource pools.</param>
		/// <param name="resourceServers">The resource servers.</param>
		/// <param name="progress">Provides progress</param>
		/// <returns>List of <see cref="MassOperationResult"/> objects per resource pool.</returns>
		[HttpPost, Route("mass-ops/add-servers")]
		Task<List<MassOperationResult>> MassAddResourceServersAsync(List<ObjectIdentifier> resourcePools, List<ObjectIdentifier> resourceServers, IProgress<ProgressReport> progress);
		
		/// <summary>
		/// Mass operation to add the given resource servers to the given resource pools.
		/// </summary>
		/// <param name="resourcePools">The resource pools.</param>
		/// <param name="resourceServers">The resource servers.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Provides progress</param>
		/// <returns>List of <see cref="MassOperationResult"/> objects per resource pool.</returns>
		[HttpPost, Route("mass-ops/add-servers")]
		Task<List<MassOperationResult>> MassAddResourceServersAsync(List<ObjectIdentifier> resourcePools, List<ObjectIdentifier> resourceServers, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Mass operation to remove the given resource servers from the given resource pools.
		/// </summary>
		/// <param name="resourcePools">The resource pools.</param>
		/// <param name="resourceServers">The resource servers.</param>
		/// <returns>List of <see cref="MassOperationResult"/> objects per resource pool.</returns>
		[HttpPost, Route("mass-ops/remove-servers")]
		Task<List<MassOperationResult>> MassRemoveResourceServersAsync(List<ObjectIdentifier> resourcePools, List<ObjectIdentifier> resourceServers);
		
		/// <summary>
		/// Mass operation to remove the given resource servers from the given resource pools.
		/// </summary>
		/// <param name="resourcePools">The resource pools.</param>
		/// <param name="resourceServers">The resource servers.</param>
		/// <param name="progress">Provides progress</param>
		/// <returns>List of <see cref="MassOperationResult"/> objects per resource pool.</returns>
		[HttpPost, Route("mass-ops/remove-servers")]
		Task<List<MassOperationResult>> MassRemoveResourceServersAsync(List<ObjectIdentifier> resourcePools, List<ObjectIdentifier> resourceServers, IProgress<ProgressReport> progress);
		
		/// <summary>
		/// Mass operation to remove the given resource servers from the given resource pools.
		/// </summary>
		/// <param name="resourcePools">The resource pools.</param>
		/// <param name="resourceServers">The resource servers.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Provides progress</param>
		/// <returns>List of <see cref="MassOperationResult"/> objects per resource pool.</returns>
		[HttpPost, Route("mass-ops/remove-servers")]
		Task<List<MassOperationResult>> MassRemoveResourceServersAsync(List<ObjectIdentifier> resourcePools, List<ObjectIdentifier> resourceServers, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries resource pools by the given resource server.
		/// </summary>
		/// <param name="resourceServerID">The resource server identifier.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The maximum count of items to return.</param>
		/// <returns>Return representation of the query and query results.</returns>
		[HttpPost, Route("query-by-resource-server/{resourceServerID:int}")]
		Task<QueryResultSlim> QueryByResourceServerAsync(int resourceServerID, QueryRequest request, int start, int length);

		/// <summary>
		/// Queries resource pools by the given resource server.
		/// </summary>
		/// <param name="resourceServerID">The resource server identifier.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The maximum count of items to return.</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Return representation of the query and query results.</returns>
		[HttpPost, Route("query-by-resource-server/{resourceServerID:int}")]
		Task<QueryResultSlim> QueryByResourceServerAsync(int resourceServerID, QueryRequest request, int start, int length, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries resource pools by the given resource server.
		/// </summary>
		/// <param name="resourceServerID">The resource server identifier.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The maximum count of items to return.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Return representation of the query and query results.</returns>
		[HttpPost, Route("query-by-resource-server/{resourceServerID:int}")]
		Task<QueryResultSlim> QueryByResourceServerAsync(int resourceServerID, QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
		
		/// <summary>
		/// Queries resource pools that are eligible for the given resource server.
		/// </summary>
		/// <param name="resourceServerID">The resource server identifier.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The maximum count of items to return.</param>
		/// <returns>Return representation of the query and query results.</returns>
		[HttpPost, Route("query-eligible-by-resource-server/{resourceServerID:int}")]
		Task<QueryResultSlim> QueryEligibleByResourceServerAsync(int resourceServerID, QueryRequest request, int start, int length);

		/// <summary>
		/// Queries resource pools that are eligible for the given resource server.
		/// </summary>
		/// <param name="resourceServerID">The resource server identifier.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The maximum count of items to return.</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Return representation of the query and query results.</returns>
		[HttpPost, Route("query-eligible-by-resource-server/{resourceServerID:int}")]
		Task<QueryResultSlim> QueryEligibleByResourceServerAsync(int resourceServerID, QueryRequest request, int start, int length, IProgress<ProgressReport> progress);

		/// <summary>
		/// Queries resource pools that are eligible for the given resource server.
		/// </summary>
		/// <param name="resourceServerID">The resource server identifier.</param>
		/// <param name="request">The request.</param>
		/// <param name="start">The index of the first item to return.</param>
		/// <param name="length">The maximum count of items to return.</param>
		/// <param name="cancel">Indicates that an operation should be cancelled</param>
		/// <param name="progress">Reports progress</param>
		/// <returns>Return representation of the query and query results.</returns>
		[HttpPost, Route("query-eligible-by-resource-server/{resourceServerID:int}")]
		Task<QueryResultSlim> QueryEligibleByResourceServerAsync(int resourceServerID, QueryRequest request, int start, int length, CancellationToken cancel, IProgress<ProgressReport> progress);
	}
}
