/*
 * Finds the file shares and bulk-load (SQL) shares that a Relativity server exposes and sorts them
 * into valid and invalid sets. SearchAsync first asks the instance-settings service whether the
 * server is a cloud instance. It then picks one of four paths from the search context: a resource
 * server, a workspace, a resource pool, or all pools. Each path turns resource servers into
 * RelativityFileShare and RelativityBulkLoadFileShare objects, which on a cloud instance carry a
 * document root or BCP path, or an error text. CreateFileStorageSearchResults then splits them by
 * validity, and every service client is requested from the injected factory at the point of use.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Defines an instance of the class that performs a file storage search.
	/// </summary>
	/// <seealso cref="Relativity.Transfer.IFileStorageSearch" />
	internal class FileStorageSearch : IFileStorageSearch
	{
		private readonly ITransferLog transferLog;
		/// <summary>
		/// Source of every service client the search uses; a client is requested at each call site
		/// rather than kept in a field.
		/// </summary>
		private readonly IServiceFactory serviceFactory;

		/// <summary>
		/// Initializes a new instance of the <see cref="FileStorageSearch" /> class.
		/// Throws an exception if the connection information is null.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">configuration</exception>
		/// <param name="connectionInfo">The connection information.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="log">The logger.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// configuration.
		/// </exception>
		public FileStorageSearch(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log) : this(connectionInfo, new ServiceFactory(connectionInfo, configuration, log), log, configuration.MaxHttpRetryAttempts, configuration.HttpTimeoutSeconds)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FileStorageSearch" /> class.
		/// Throws an exception if the connection information is null.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// connectionInfo
		/// or
		/// serviceFactory
		/// or
		/// log
		/// </exception>
		/// <param name="connectionInfo">The connection information.</param>
		/// <param name="serviceFactory">The service factory.</param>
		/// <param name="log">The logger.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// serviceFactory
		/// </exception>
		internal FileStorageSearch(RelativityConnectionInfo connectionInfo, IServiceFactory serviceFactory, ITransferLog log) : this(connectionInfo, serviceFactory, log, 5, 300d)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FileStorageSearch" /> class.
		/// Throws an exception if the connection information is null.
		/// </summary>
		/// <exception cref="System.ArgumentNullException">
		/// connectionInfo
		/// or
		/// serviceFactory
		/// or
		/// log
		/// </exception>
		/// <param name="connectionInfo">The connection information.</param>
		/// <param name="serviceFactory">The service factory.</param>
		/// <param name="log">The logger.</param>
		/// <param name="maxRetryAttempts">The maximum retry attempts.</param>
		/// <param name="timeoutSeconds">The timeout seconds.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// serviceFactory
		/// or
		/// log
		/// </exception>
		private FileStorageSearch(RelativityConnectionInfo connectionInfo, IServiceFactory serviceFactory, ITransferLog log, int maxRetryAttempts, double timeoutSeconds)
		{
			// All three null checks run before any field is assigned, so a failed construction
			// never yields a partly initialised object.
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (serviceFactory == null)
			{
				throw new ArgumentNullException(nameof(serviceFactory));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.serviceFactory = serviceFactory;
			this.transferLog = log;
			this.ConnectionInfo = connectionInfo;
			// Retry and timeout values are stored without range checks; the internal constructor
			// supplies 5 attempts and 300 seconds, the public one the configuration's values.
			this.MaxRetryAttempts = maxRetryAttempts;
			this.TimeoutSeconds = timeoutSeconds;
		}

		/// <summary>
		/// Gets the connection information.
		/// </summary>
		/// <value>
		/// The connection information.
		/// </value>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets the maximum number of retry attempts.
		/// </summary>
		/// <value>
		/// The maximum retry attempts.
		/// </value>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the timeout seconds.
		/// </summary>
		/// <value>
		/// The timeout seconds.
		/// </value>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Runs an asynchronous operation to perform a file storage search.
		/// </summary>
		/// <returns>
		/// The task object representing the asynchronous operation.
		/// </returns>
		public Task<FileStorageSearchResults> SearchAsync()
		{
			// Equivalent to searching with FileStorageSearchContext.Empty and no cancellation.
			return this.SearchAsync(CancellationToken.None);
		}

		/// <summary>
		/// Runs an asynchronous operation to perform a file storage search.
		/// </summary>
		/// <param name="token"> The token to monitor cancellation requests. </param>
		/// <returns>
		/// The task object representing the asynchronous operation.
		/// </returns>
		public Task<FileStorageSearchResults> SearchAsync(CancellationToken token)
		{
			// Empty has no conditions, a zero ResourceServerId and a WorkspaceId of -1, so it
			// fails every "> 0" test below and ends in the all-resource-pools search.
			return this.SearchAsync(FileStorageSearchContext.Empty, token);
		}

		/// <summary>
		/// Runs an asynchronous operation to perform a file storage search.
		/// </summary>
		/// <param name="context">The search context.</param>
		/// <returns>
		/// The task object representing the asynchronous operation.
		/// </returns>
		public Task<FileStorageSearchResults> SearchAsync(FileStorageSearchContext context)
		{
			return this.SearchAsync(context, CancellationToken.None);
		}

		/// <summary>
		/// Runs an asynchronous operation to perform a file storage search.
		/// </summary>
		/// <param name="context">The search context.</param>
		/// <param name="token"> The token to monitor cancellation requests. </param>
		/// <returns>
		/// The task object representing the asynchronous operation.
		/// </returns>
		/// <exception cref="ArgumentNullException">context.</exception>
		public async Task<FileStorageSearchResults> SearchAsync(FileStorageSearchContext context, CancellationToken token)
		{
			// A null context is rejected before any service call; callers wanting an unfiltered
			// search pass FileStorageSearchContext.Empty instead.
			if (context == null)
			{
				throw new ArgumentNullException(nameof(context));
			}

			this.transferLog.LogDebug("Preparing to retrieve instance settings from the '{Host}' Relativity server to support the file storage search...", this.ConnectionInfo.Host);
			// The cloud flag is fetched first because every path uses it to decide whether
			// document roots and BCP paths are resolved and whether shares are validated.
			bool cloudInstance = await this.serviceFactory.CreateInstanceSettingsConfigurationService().GetIsCloudInstanceAsync(token).ConfigureAwait(false);
			this.transferLog.LogDebug("Successfully retrieved the instance settings. The '{Host}' Relativity server cloud setting: {CloudInstance}", this.ConnectionInfo.Host, cloudInstance);

			// Precedence is resource server, then workspace, then resource pool, then all pools;
			// within each level an explicit condition string wins over the ID or name, so a
			// context with both ResourceServerId 7 and WorkspaceId 9 searches only resource server
			// 7.
			if (!string.IsNullOrEmpty(context.ResourceServerCondition) || context.ResourceServerId > 0)
			{
				// With no condition and ResourceServerId 1234 the built condition is 'ArtifactID'
				// == 1234.
				string condition = !string.IsNullOrEmpty(context.ResourceServerCondition) ? context.ResourceServerCondition : $"'ArtifactID' == {context.ResourceServerId}";
				return await GetResourceServerConditionSearchResultsAsync(condition, cloudInstance, token).ConfigureAwait(false);
			}
			else if (!string.IsNullOrEmpty(context.WorkspaceCondition) || context.WorkspaceId > 0)
			{
				// With no condition and WorkspaceId 1015 the built condition is ('Case Artifact
				// ID' == 1015).
				string condition = !string.IsNullOrEmpty(context.WorkspaceCondition) ? context.WorkspaceCondition : $"('Case Artifact ID' == {context.WorkspaceId})";
				return await GetWorkspaceConditionSearchResultsAsync(condition, cloudInstance, token).ConfigureAwait(false);
			}

			// Only the pool and all-pools paths reach this point; they gather generic resource
			// servers first and then resolve file-share and SQL details separately.
			var allResourceServers = new List<ResourceServer>();
			if (!string.IsNullOrEmpty(context.ResourcePoolCondition) || !string.IsNullOrEmpty(context.ResourcePoolName))
			{
				// The pool name is inserted between single quotes as given, so ResourcePoolName
				// Default becomes 'Name' == 'Default'.
				var condition = !string.IsNullOrEmpty(context.ResourcePoolCondition) ? context.ResourcePoolCondition : $"'Name' == '{context.ResourcePoolName}'";
				allResourceServers.AddRange(await this.GetResourceServersByResourcePoolConditionAsync(condition, token).ConfigureAwait(false));
			}
			else
			{
				allResourceServers.AddRange(await this.GetAllResourceServersAsync(token).ConfigureAwait(false));
			}

			// A server that belongs to several pools is returned once per pool, so entries are
			// grouped on ArtifactId plus the hash of their type and the first of each group is
			// kept.
			var allDistinctResourceServers = allResourceServers.GroupBy(x => x.ArtifactId + (x.ResourceServerType?.GetHashCode() ?? 0)).Select(y => y.First()).ToList();
			// File shares and bulk-load shares are resolved one after the other from the same
			// de-duplicated list.
			var relativityFileShares = await this.GetRelativityFileSharesAsync(allDistinctResourceServers, cloudInstance, token).ConfigureAwait(false);
			var relativityBulkLoadFileShares = await this.GetRelativityBulkLoadFileSharesAsync(allDistinctResourceServers, cloudInstance, token).ConfigureAwait(false);

			var fileStorageSearchResults = this.CreateFileStorageSearchResults(relativityFileShares, relativityBulkLoadFileShares, cloudInstance);
			this.transferLog.LogDebug("Successfully performed the file storage search from the '{Host}' Relativity server.", this.ConnectionInfo.Host);
			return fileStorageSearchResults;
		}

		/// <summary>
		/// Applies only to cloud instances: a share is valid when it has no error text, has an
		/// Aspera credential, a document root and a name, and, when validateUrl is true, also a
		/// URL.
		/// </summary>
		private static bool ValidateCloudRelativityFileShare(RelativityFileShareBase fileShare, bool validateUrl)
		{
			try
			{
				var validate = string.IsNullOrEmpty(fileShare.Error) && fileShare.AsperaCredential != null && !string.IsNullOrEmpty(fileShare.DocRoot) && !string.IsNullOrEmpty(fileShare.Name);
				if (validateUrl)
				{
					validate = validate && !string.IsNullOrEmpty(fileShare.Url);
				}

				return validate;
			}
			catch (Exception)
			{
				// Any exception raised while reading the share's properties makes the share count
				// as invalid instead of failing the whole search.
				return false;
			}
		}

		private async Task<IEnumerable<ResourceServer>> GetAllResourceServersAsync(CancellationToken token)
		{
			this.transferLog.LogDebug("Preparing to perform the 'all' resource pool file storage search on the '{Host}' Relativity server...", this.ConnectionInfo.Host);
			var service = this.serviceFactory.CreateResourcePoolService();
			var servers = new List<ResourceServer>();
			var pools = await service.GetResourcePoolsAsync(token).ConfigureAwait(false);
			// Pools are queried one at a time, awaiting each pool's servers before the next, and
			// results are appended in pool order.
			foreach (var pool in pools)
			{
				servers.AddRange(await service.GetResourceServersAsync(pool, token).ConfigureAwait(false));
			}

			return servers;
		}

		private async Task<IEnumerable<ResourceServer>> GetResourceServersByResourcePoolConditionAsync(string condition, CancellationToken token)
		{
			this.transferLog.LogDebug("Preparing to perform the '{ResourcePoolCondition}' file storage search using the resource pool condition on the '{Host}' Relativity server...", condition, this.ConnectionInfo.Host);
			var service = this.serviceFactory.CreateResourcePoolService();
			var servers = new List<ResourceServer>();
			// Same per-pool collection as the all-pools search, except that the pool list is
			// filtered by the condition.
			var pools = await service.GetResourcePoolsAsync(condition, token).ConfigureAwait(false);
			foreach (var pool in pools)
			{
				servers.AddRange(await service.GetResourceServersAsync(pool, token).ConfigureAwait(false));
			}

			return servers;
		}

		private async Task<FileStorageSearchResults> GetResourceServerConditionSearchResultsAsync(string condition, bool cloudInstance, CancellationToken token)
		{
			this.transferLog.LogDebug("Preparing to perform the '{ResourceServerCondition}' file storage search using the resource server condition on the '{Host}' Relativity server...", condition, this.ConnectionInfo.Host);
			var fileShareResourceServers = await this.serviceFactory.CreateResourceServerService().GetFileShareResourceServersAsync(condition, token).ConfigureAwait(false);
			// A resource-server search yields only file shares; the bulk-load lists passed on are
			// empty.
			var fileShares = this.GetRelativityFileShares(fileShareResourceServers, cloudInstance);

			var fileStorageSearchResults = this.CreateFileStorageSearchResults(fileShares, new List<RelativityBulkLoadFileShare>(), cloudInstance);
			this.transferLog.LogDebug("Successfully performed the '{ResourceServerCondition}' file storage search using the resource server condition on the '{Host}' Relativity server.", condition, this.ConnectionInfo.Host);
			return fileStorageSearchResults;
		}

		private async Task<FileStorageSearchResults> GetWorkspaceConditionSearchResultsAsync(string condition, bool cloudInstance, CancellationToken token)
		{
			this.transferLog.LogDebug("Preparing to perform the '{WorkspaceCondition}' file storage search using the workspace condition on the '{Host}' Relativity server...", condition, this.ConnectionInfo.Host);
			// Workspace lookup returns each workspace together with its file-share and SQL
			// resource servers, which feed the conversions below.
			var workspaces = await this.serviceFactory.CreateWorkspaceService().GetAllWorkspacesAsync(condition, true, token).ConfigureAwait(false);
			var allFileShareResourceServers = new List<FileShareResourceServer>();
			var allSqlResourceServers = new List<SqlResourceServer>();
			foreach (var workspace in workspaces)
			{
				// Duplicates are removed within each workspace by ArtifactId; the combined lists
				// still receive one entry per workspace that lists a given server.
				allFileShareResourceServers.AddRange(workspace.FileShareResourceServers.GroupBy(x => x.ArtifactId).Select(y => y.First()));
				allSqlResourceServers.AddRange(workspace.SqlResourceServers.GroupBy(x => x.ArtifactId).Select(y => y.First()));
			}

			var fileShares = this.GetRelativityFileShares(allFileShareResourceServers, cloudInstance);
			var bulkLoadFileShares = this.GetRelativityBulkLoadFileShares(allSqlResourceServers, cloudInstance);

			var fileStorageSearchResults = this.CreateFileStorageSearchResults(fileShares, bulkLoadFileShares, cloudInstance);
			this.transferLog.LogDebug("Successfully performed the '{WorkspaceCondition}' file storage search using the workspace condition on the '{Host}' Relativity server.", condition, this.ConnectionInfo.Host);
			return fileStorageSearchResults;
		}

		private async Task<IEnumerable<RelativityFileShare>> GetRelativityFileSharesAsync(IEnumerable<ResourceServer> resourceServers, bool cloudInstance, CancellationToken token)
		{
			// Only servers accepted by ResourceServerType.IsFileShareMatch are sent to the
			// resource-server service for file-share details.
			var fileShareResourceServers = await this.serviceFactory.CreateResourceServerService().GetFileShareResourceServersAsync(resourceServers.Where(x => ResourceServerType.IsFileShareMatch(x.ResourceServerType)), token).ConfigureAwait(false);
			return this.GetRelativityFileShares(fileShareResourceServers, cloudInstance);
		}

		private IEnumerable<RelativityFileShare> GetRelativityFileShares(IEnumerable<FileShareResourceServer> fileShareResourceServers, bool cloudInstance)
		{
			var fileShares = new List<RelativityFileShare>();
			foreach (var fileShareResourceServer in fileShareResourceServers)
			{
				string docRoot = null;
				string error = null;
				// On-premises shares keep a null document root and null error, and they count as
				// valid later without any checks.
				if (cloudInstance)
				{
					try
					{
						// A missing credential is recorded as error text rather than thrown, so
						// the share is still returned and later lands in the invalid list.
						if (fileShareResourceServer.AsperaCredential == null)
						{
							error = Resources.CoreStrings.FileShareTransferCredentialDoesNotExistErrorMessage;
						}
						else
						{
							docRoot = UncPathToDocRootConverter.Convert(fileShareResourceServer.UncPath, true);
						}
					}
					catch (Exception ex)
					{
						// Conversion failures are kept as the share's error message, which makes
						// the cloud validation reject that share.
						error = ex.Message;
					}
				}

				fileShares.Add(new RelativityFileShare(fileShareResourceServer, docRoot, error));
			}

			return fileShares;
		}

		private async Task<IEnumerable<RelativityBulkLoadFileShare>> GetRelativityBulkLoadFileSharesAsync(IEnumerable<ResourceServer> resourceServers, bool cloudInstance, CancellationToken token)
		{
			// Only servers accepted by ResourceServerType.IsSqlMatch are used, and only their
			// artifact IDs are carried forward.
			var sqlResourceServerIds = resourceServers.Where(x => ResourceServerType.IsSqlMatch(x.ResourceServerType)).Select(x => x.ArtifactId).ToList();
			// With no SQL servers the method returns early without a service call, so no "IN []"
			// condition is ever built.
			if (sqlResourceServerIds.Count == 0)
			{
				return Enumerable.Empty<RelativityBulkLoadFileShare>();
			}

			// IDs 101 and 205 produce ('ArtifactID' IN [101,205]).
			var condition = $"('ArtifactID' IN [{string.Join(",", sqlResourceServerIds)}])";
			var sqlResourceServers = await this.serviceFactory.CreateResourceServerService().GetSqlResourceServersAsync(condition, token).ConfigureAwait(false);
			return this.GetRelativityBulkLoadFileShares(sqlResourceServers, cloudInstance);
		}

		private IEnumerable<RelativityBulkLoadFileShare> GetRelativityBulkLoadFileShares(IEnumerable<SqlResourceServer> sqlResourceServers, bool cloudInstance)
		{
			var fileShares = new List<RelativityBulkLoadFileShare>();
			foreach (var sqlResourceServer in sqlResourceServers)
			{
				string bcpPath = null;
				string error = null;
				// As with file shares, on-premises entries keep a null BCP path and error and are
				// accepted as valid.
				if (cloudInstance)
				{
					try
					{
						if (sqlResourceServer.AsperaCredential == null)
						{
							error = Resources.CoreStrings.SqlResourceAsperaCredentialDoesNotExistErrorMessage;
						}
						else if (sqlResourceServer.AsperaCredential == null)
						{
							error = Resources.CoreStrings.SqlResourceTransferCredentialDoesNotExistErrorMessage;
						}
						else
						{
							// The BCP path is taken directly from the server record with no
							// conversion, unlike the document root of file shares.
							bcpPath = sqlResourceServer.BcpPath;
						}
					}
					catch (Exception ex)
					{
						error = ex.Message;
					}
				}

				// Every SQL server yields exactly one bulk-load share, whether or not an error was
				// recorded.
				fileShares.Add(new RelativityBulkLoadFileShare(sqlResourceServer, bcpPath, error));
			}

			return fileShares;
		}

		private FileStorageSearchResults CreateFileStorageSearchResults(IEnumerable<RelativityFileShare> fileShares, IEnumerable<RelativityBulkLoadFileShare> bulkLoadFileShares, bool cloudInstance)
		{
			var invalidFileShares = new List<RelativityFileShare>();
			var validFileShares = new List<RelativityFileShare>();
			var invalidBulkLoadFileShares = new List<RelativityBulkLoadFileShare>();
			var validBulkLoadFileShares = new List<RelativityBulkLoadFileShare>();

			foreach (var fileShare in fileShares)
			{
				// On-premises shares skip validation entirely; cloud file shares must also have a
				// URL.
				if (!cloudInstance || ValidateCloudRelativityFileShare(fileShare, true))
				{
					validFileShares.Add(fileShare);
				}
				else
				{
					invalidFileShares.Add(fileShare);
				}
			}

			foreach (var bulkLoadFileShare in bulkLoadFileShares)
			{
				// Bulk-load shares are validated with validateUrl false, so a missing URL does not
				// make them invalid.
				if (!cloudInstance || ValidateCloudRelativityFileShare(bulkLoadFileShare, false))
				{
					validBulkLoadFileShares.Add(bulkLoadFileShare);
				}
				else
				{
					invalidBulkLoadFileShares.Add(bulkLoadFileShare);
				}
			}

			validFileShares = validFileShares.Except(invalidFileShares).ToList();
			validBulkLoadFileShares = validBulkLoadFileShares.Except(invalidBulkLoadFileShares).ToList();

			// The valid and invalid sets go to FileStorageSearchResults, which rejects null lists;
			// empty lists are allowed.
			return new FileStorageSearchResults(this.ConnectionInfo, cloudInstance, validFileShares, invalidFileShares, validBulkLoadFileShares, invalidBulkLoadFileShares);
		}
	}
}
