using Newtonsoft.Json;
using Polly;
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
	/// Represents a resource server service.
	/// </summary>
	internal class ResourceServerService : RestServiceBase, IResourceServerService
	{
		private readonly RelativityConnectionInfo connectionInfo;
		private readonly ITransferLog transferLog;

		/// <summary>
		/// Initializes a new instance of the <see cref="ResourceServerService" /> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The client configuration.</param>
		/// <param name="log">The transfer log.</param>
		/// <exception cref="System.ArgumentNullException">The connection information cannot be null.</exception>
		/// <exception cref="System.ArgumentNullException">The log cannot be null.</exception>
		public ResourceServerService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
			// The base constructor runs before these checks, so it receives the arguments before
			// they are checked here.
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
		}

		/// <summary>
		/// Gets all Fileshare resource servers.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of Fileshare resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(CancellationToken token)
		{
			// The cast picks the condition overload; without it a null would be ambiguous with the
			// collection overload.
			return GetFileShareResourceServersAsync((string) null, token);
		}

		/// <summary>
		/// Gets all Fileshare resource servers based on the server names specified.
		/// </summary>
		/// <param name="resourceServers">The collection of resource servers.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of Fileshare resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">The resource server collection cannot be null.</exception>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(
			IEnumerable<ResourceServer> resourceServers, CancellationToken token)
		{
			if (resourceServers == null)
			{
				throw new ArgumentNullException(nameof(resourceServers));
			}

			var resourceServerIds = resourceServers.Select(x => x.ArtifactId).ToList();
			// An empty collection returns at once without a request; an IN list with no ids would
			// not form a valid condition.
			if (resourceServerIds.Count == 0)
			{
				return Task.FromResult(Enumerable.Empty<FileShareResourceServer>());
			}

			string ids = string.Join(",", resourceServerIds);
			// Duplicate ids stay in the list. For ids 10 and 12 the condition is ('ArtifactID' IN
			// [10,12]).
			string condition = $"('ArtifactID' IN [{ids}])";
			return GetFileShareResourceServersAsync(condition, token);
		}

		/// <summary>
		/// Gets all Fileshare resource servers that match the query condition.
		/// </summary>
		/// <param name="condition">The Relativity query condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of Fileshare resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public async Task<IEnumerable<FileShareResourceServer>> GetFileShareResourceServersAsync(string condition,
			CancellationToken token)
		{
			transferLog.LogDebug(
				"Preparing to retrieve all file share resource servers that match the '{Condition}' query condition from the '{Host}' Relativity server.",
				condition, connectionInfo.Host);

			var api = new RestClient(new HttpConnectionInfo(connectionInfo), transferLog, TimeoutSeconds,
				MaxRetryAttempts);
			var dto = new QueryDto {Query = {Condition = condition}};
			string json = SerializationHelper.SerializeToJson(dto);

			QueryResultSetDto<FileShareResourceServerDto> resourceServerResults =
				await api.RequestPostAsync<QueryResultSetDto<FileShareResourceServerDto>>(
						"/relativity.rest/api/Relativity.Services.ResourceServer.IResourceServerModule/File%20Share%20Resource%20Server%20Manager/QueryAsync",
						json,
						retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
						(exception, timespan, context) =>
						{
							transferLog.LogError(exception,
								"Retry - {Timespan} - Failed to retrieve all file share resource server information.",
								timespan);
						},
						code => "query file share resource servers by condition",
						code => string.Format(CultureInfo.CurrentCulture,
							CoreStrings.FileShareResourceServerHttpPostExceptionMessage, connectionInfo.Host),
						token)
					.ConfigureAwait(false);

			if (!resourceServerResults.Success)
			{
				throw new TransferException(resourceServerResults.CreateExceptionMessage());
			}

			// The cloud flag is fetched once per call and given to every server in the result.
			bool cloudInstance = await GetIsRelativityOneInstanceAsync(token).ConfigureAwait(false);

			var fileShareResourceServers = resourceServerResults.Results
				.Select(x => CreateFileShareResourceServer(x.Artifact, cloudInstance)).ToList();
			transferLog.LogDebug(
				"Successfully retrieved {FileShareResourceServerCount} resource servers that matched the '{Condition}' query condition from the '{Host}' Relativity server.",
				fileShareResourceServers.Count, condition, connectionInfo.Host);

			// Credentials are fetched one server at a time, so this takes one extra request per
			// server, and one failure stops the whole call.
			ICredentialService credentialService = ServiceFactory.CreateCredentialService();
			foreach (FileShareResourceServer server in fileShareResourceServers)
			{
				server.AsperaCredential = await credentialService
					.GetResourceServerAsperaCredentialAsync(server.ArtifactId, token).ConfigureAwait(false);
			}

			return fileShareResourceServers;
		}

		/// <summary>
		/// Gets all resource servers.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public Task<IEnumerable<ResourceServer>> GetResourceServersAsync(CancellationToken token)
		{
			// The cast picks the condition overload for the null argument.
			return GetResourceServersAsync((string) null, token);
		}

		/// <summary>
		/// Gets all resource servers that match the query condition.
		/// </summary>
		/// <param name="condition">The Relativity query condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public async Task<IEnumerable<ResourceServer>> GetResourceServersAsync(string condition, CancellationToken token)
		{
			transferLog.LogDebug(
				"Preparing to retrieve all resource servers that match the '{Condition}' query condition from the '{Host}' Relativity server.",
				condition, connectionInfo.Host);

			var api = new RestClient(new HttpConnectionInfo(connectionInfo), transferLog, TimeoutSeconds, MaxRetryAttempts);
			var dto = new QueryDto { Query = { Condition = condition } };
			string json = SerializationHelper.SerializeToJson(dto);

			QueryResultSetDto<ResourceServerDto> resourceServerResults = await api.RequestPostAsync<QueryResultSetDto<ResourceServerDto>>(
				"/relativity.rest/api/Relativity.Services.ResourceServer.IResourceServerModule/Resource%20Server%20Manager/QueryAsync",
				json,
				retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
				(exception, timespan, context) =>
				{
					transferLog.LogError(exception, "Retry - {Timespan} - Failed to retrieve all resource server information.",
						timespan);
				},
				code => "query resource servers by condition",
				code => string.Format(CultureInfo.CurrentCulture, CoreStrings.ResourceServerHttpPostExceptionMessage, connectionInfo.Host),
				token)
				.ConfigureAwait(false);

			if (!resourceServerResults.Success)
			{
				throw new TransferException(resourceServerResults.CreateExceptionMessage());
			}

			bool cloudInstance = await GetIsRelativityOneInstanceAsync(token).ConfigureAwait(false);
			var resourceServers = resourceServerResults.Results.Select(x => CreateResourceServer(x.Artifact, cloudInstance)).ToList();
			transferLog.LogDebug(
				"Successfully retrieved {ResourceServerCount} resource servers that matched the '{Condition}' query condition from the '{Host}' Relativity server.",
				resourceServers.Count, condition, connectionInfo.Host);

			return resourceServers;
		}

		/// <summary>
		/// Gets all SQL resource servers that match the query condition.
		/// </summary>
		/// <param name="condition">The Relativity query condition.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>
		/// The collection of SQL resource server information as an asynchronous operation.
		/// </returns>
		/// <exception cref="TransferException">The HTTP call was not successful.</exception>
		public async Task<IEnumerable<SqlResourceServer>> GetSqlResourceServersAsync(string condition, CancellationToken token)
		{
			IEnumerable<ResourceServer> results = await GetResourceServersAsync(condition, token).ConfigureAwait(false);
			// The flag is fetched again here although GetResourceServersAsync already fetched it,
			// and the value from this call is the one applied to every SQL server.
			bool cloudInstance = await GetIsRelativityOneInstanceAsync(token).ConfigureAwait(false);
			// Both the standard and the alternative SQL type names are accepted, ignoring case;
			// all other types are dropped.
			List<SqlResourceServer> sqlResourceServers = results
				.Where(x => x.ResourceServerType != null
					&& (
						string.Compare(x.ResourceServerType.Name, ResourceServerType.SqlDistributedAltResourceServerType, StringComparison.OrdinalIgnoreCase) == 0
						|| string.Compare(x.ResourceServerType.Name, ResourceServerType.SqlDistributedResourceServerType, StringComparison.OrdinalIgnoreCase) == 0
						|| string.Compare(x.ResourceServerType.Name, ResourceServerType.SqlPrimaryAltResourceServerType, StringComparison.OrdinalIgnoreCase) == 0
						|| string.Compare(x.ResourceServerType.Name, ResourceServerType.SqlPrimaryResourceServerType, StringComparison.OrdinalIgnoreCase) == 0
					))
				.Select(x => new SqlResourceServer
				{
					ArtifactId = x.ArtifactId,
					BcpPath = null,
					CloudInstance = cloudInstance,
					Name = x.Name,
					ResourceServerType = x.ResourceServerType,
					Version = null
				}).ToList();

			ICredentialService credentialService = ServiceFactory.CreateCredentialService();
			foreach (SqlResourceServer server in sqlResourceServers)
			{
				// The alternative names are rewritten to the standard ones so callers see one name
				// per kind. This changes the type object shared with the result of
				// GetResourceServersAsync.
				if (string.Compare(server.ResourceServerType.Name, ResourceServerType.SqlPrimaryAltResourceServerType, StringComparison.OrdinalIgnoreCase) == 0)
				{
					server.ResourceServerType.Name = ResourceServerType.SqlPrimaryResourceServerType;
				}
				else if (string.Compare(server.ResourceServerType.Name, ResourceServerType.SqlDistributedAltResourceServerType, StringComparison.OrdinalIgnoreCase) == 0)
				{
					server.ResourceServerType.Name = ResourceServerType.SqlDistributedResourceServerType;
				}

				server.AsperaCredential = await credentialService
					.GetResourceServerAsperaCredentialAsync(server.ArtifactId, token).ConfigureAwait(false);
			}

			return sqlResourceServers;
		}

		/// <summary>
		/// Internal so that other code in the assembly can build a file share server from a DTO; a
		/// missing server type gives id 0 and a null name.
		/// </summary>
		internal static FileShareResourceServer CreateFileShareResourceServer(FileShareResourceServerDto dto, bool cloudInstance)
		{
			return new FileShareResourceServer
			{
				ArtifactId = dto.ArtifactId,
				CloudInstance = cloudInstance,
				Name = dto.Name,
				ResourceServerType = new ResourceServerType
				{
					ArtifactId = dto.ServerType?.ArtifactId ?? 0,
					Name = dto.ServerType?.Name
				},
				UncPath = dto.UncPath
			};
		}

		private static ResourceServer CreateResourceServer(ResourceServerDto dto, bool cloudInstance)
		{
			return new ResourceServer
			{
				ArtifactId = dto.ArtifactId,
				CloudInstance = cloudInstance,
				Name = dto.Name,
				ResourceServerType = new ResourceServerType
				{
					ArtifactId = dto.ServerType?.ArtifactId ?? 0,
					Name = dto.ServerType?.Name
				}
			};
		}
	}
}
