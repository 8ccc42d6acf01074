using Newtonsoft.Json;
using Relativity.Transfer.Dto;
using Relativity.Transfer.Resources;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a resource pool service.
	/// </summary>
	internal class ResourcePoolService : IResourcePoolService
	{
		private readonly RelativityConnectionInfo connectionInfo;
		private readonly ITransferLog transferLog;

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourcePoolService" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <exception cref="System.ArgumentNullException">The connection information cannot be null.</exception>
		public ResourcePoolService(RelativityConnectionInfo connectionInfo)
			: this(connectionInfo, new NullTransferLog())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourcePoolService" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="log">The transfer log.</param>
		/// <exception cref="System.ArgumentNullException">The connection information cannot be null.</exception>
		/// <exception cref="System.ArgumentNullException">The log cannot be null.</exception>
		public ResourcePoolService(RelativityConnectionInfo connectionInfo, ITransferLog log)
			: this(connectionInfo, log, 5, 300d)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourcePoolService" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="maxRetryAttempts">The maximum retry attempts.</param>
		/// <param name="timeoutSeconds">The HTTP timeout in seconds.</param>
		/// <exception cref="System.ArgumentNullException">The connection information cannot be null.</exception>
		/// <exception cref="System.ArgumentNullException">The log cannot be null.</exception>
		public ResourcePoolService(RelativityConnectionInfo connectionInfo, ITransferLog log, int maxRetryAttempts,
			double timeoutSeconds)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}
			
			this.connectionInfo = connectionInfo;
			transferLog = log;
			MaxRetryAttempts = maxRetryAttempts;
			TimeoutSeconds = timeoutSeconds;
		}

		/// <summary>
		/// Gets the Relativity connection information.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo => connectionInfo;

		/// <summary>
		/// Gets or sets the maximum retry attempts.
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the HTTP timeout in seconds.
		/// </summary>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Gets all resource pools.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of resource pool information as an asynchronous operation.
		/// </returns>
		public Task<IEnumerable<ResourcePool>> GetResourcePoolsAsync(CancellationToken token)
		{
			// A null condition is passed through unchanged to the query.
			return GetResourcePoolsAsync(null, token);
		}

		/// <summary>
		/// Gets a resource pool by name.
		/// </summary>
		/// <param name="name">The name of the resource pool.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The resource pool information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public async Task<ResourcePool> GetResourcePoolAsync(string name, CancellationToken token)
		{
			// Backslashes are doubled before quotes are escaped; in the other order the backslash
			// added for a quote would itself be doubled. For example O'Brien becomes O\'Brien
			// inside the condition.
			string escapedName = name?.Replace("\\", "\\\\").Replace("'", "\\'");
			string condition = $"'Name' == '{escapedName}'";
			var response = await GetResourcePoolsAsync(condition, token).ConfigureAwait(false);
			// Returns null when no pool matches; if several match, only the first in server order
			// is returned.
			return response.FirstOrDefault();
		}

		/// <summary>
		/// Gets all resource pools that match the query condition.
		/// </summary>
		/// <param name="condition">The Relativity query condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of resource pool information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public async Task<IEnumerable<ResourcePool>> GetResourcePoolsAsync(string condition, CancellationToken token)
		{
			transferLog.LogDebug("Preparing to retrieve all resource pools that match the '{Condition}' query condition from the '{Host}' Relativity server.",
				condition, connectionInfo.Host);

			// A new client is built per call so that the current TimeoutSeconds and
			// MaxRetryAttempts take effect, since both can be changed after construction.
			var api = new RestClient(new HttpConnectionInfo(connectionInfo), transferLog, TimeoutSeconds, MaxRetryAttempts);
			var dto = new QueryDto { Query = { Condition = condition } };
			string json = SerializationHelper.SerializeToJson(dto);

            // The wait before retry attempt n is 2^n seconds, so attempts 1, 2 and 3 wait 2, 4 and
            // 8 seconds; with the default of 5 attempts the waits add up to 62 seconds.
            QueryResultSetDto<ResourcePoolDto> response = await api.RequestPostAsync<QueryResultSetDto<ResourcePoolDto>>(
				"/relativity.rest/api/Relativity.Services.ResourcePool.IResourcePoolModule/Resource%20Pool%20Service/QueryAsync",
				json,
				retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
				(exception, timespan, context) =>
				{
					transferLog.LogError(exception, "Retry - {Timespan} - Failed to retrieve all resource pools from the '{Host}' Relativity server.",
						timespan, connectionInfo.Host);
				},
				code => "query resource pools by condition",
				code => string.Format(CultureInfo.CurrentCulture, CoreStrings.ResourcePoolHttpPostExceptionMessage, connectionInfo.Host),
				token)
				.ConfigureAwait(false);

			// The server can return a result set with Success false; that is turned into a
			// TransferException instead of yielding an empty list.
			if (!response.Success)
			{
				throw new TransferException(response.CreateExceptionMessage());
			}

			// create resource pool objects
			var resourcePools = response.Results.Select(x => CreateResourcePool(x.Artifact)).ToList();
			transferLog.LogDebug("Successfully retrieved {ResourcePoolCount} resource pools that matched the '{Condition}' query condition from the '{Host}' Relativity server.",
				resourcePools.Count, condition, connectionInfo.Host);
			return resourcePools;
		}

		/// <summary>
		/// Gets resource servers within a specific resource pool.
		/// </summary>
		/// <param name="pool">The resource pool.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public Task<IEnumerable<ResourceServer>> GetResourceServersAsync(ResourcePool pool, CancellationToken token)
		{
			// Checked here as well so the exception is thrown at once by this non-async method,
			// not stored in the returned task.
			if (pool == null)
			{
				throw new ArgumentNullException(nameof(pool));
			}

			return GetResourceServersAsync(pool, null, token);
		}

		/// <summary>
		/// Gets resource servers within a specific resource pool that match the query condition.
		/// </summary>
		/// <param name="pool">The resource pool.</param>
		/// <param name="condition">The Relativity query condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public async Task<IEnumerable<ResourceServer>> GetResourceServersAsync(ResourcePool pool, string condition, CancellationToken token)
		{
			if (pool == null)
			{
				throw new ArgumentNullException(nameof(pool));
			}

			transferLog.LogDebug("Preparing to retrieve the all resource servers within the '{ResourcePool}' from the '{Host}' Relativity server.",
				pool.Name, connectionInfo.Host);

			var api = new RestClient(new HttpConnectionInfo(connectionInfo), transferLog, TimeoutSeconds, MaxRetryAttempts);
			// The request names the pool only by its artifact id; its name is used only in the log
			// messages.
			var dto = new ResourcePoolRequestDto<ArtifactRefDto<int>>(new ArtifactRefDto<int>(pool.ArtifactId));
			string json = SerializationHelper.SerializeToJson(dto);

            // This endpoint returns a bare list with no Success flag, so there is no result check
            // as in the pool query.
            List<ResourceServerDto> response = await api.RequestPostAsync<List<ResourceServerDto>>(
				"/relativity.rest/api/Relativity.Services.ResourcePool.IResourcePoolModule/Resource%20Pool%20Service/RetrieveResourceServersAsync",
				json,
				retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
				(exception, timespan, context) =>
				{
					transferLog.LogError(exception, "Retry - {Timespan} - Failed to retrieve all resource server information from the '{Host}' Relativity server.",
						timespan, connectionInfo.Host);
				},
				code => "query resource servers by resource pool and condition",
				code => string.Format(CultureInfo.CurrentCulture, CoreStrings.ResourceServerHttpPostExceptionMessage, connectionInfo.Host),
				token)
				.ConfigureAwait(false);

			var resourceServers = new List<ResourceServer>();
			foreach (var x in response)
			{
				// Every server is tied back to the pool it was requested for, which the response
				// does not carry.
				resourceServers.Add(CreateResourceServer(pool, x));
			}

			transferLog.LogDebug("Successfully retrieved {ResourcePoolCount} within the '{ResourcePool}' from the '{Host}' Relativity server.",
				resourceServers.Count, pool.Name, connectionInfo.Host);
			return resourceServers;
		}

		private static ResourcePool CreateResourcePool(ResourcePoolDto dto)
		{
			return new ResourcePool
			{
				ArtifactId = dto.ArtifactId,
				Name = dto.Name
			};
		}

		/// <summary>
		/// A missing server type still yields a ResourceServerType, with id 0 and a null name, so
		/// callers never see a null type from this method.
		/// </summary>
		private static ResourceServer CreateResourceServer(ResourcePool pool, ResourceServerDto dto)
		{
			return new ResourceServer
			{
				ArtifactId = dto.ArtifactId,
				Name = dto.Name,
				ResourcePool = pool,
				ResourceServerType = new ResourceServerType
				{
					ArtifactId = dto.ServerType?.ArtifactId ?? 0,
					Name = dto.ServerType?.Name
				}
			};
		}
	}
}
