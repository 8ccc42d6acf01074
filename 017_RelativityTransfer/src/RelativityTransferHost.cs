/*
 * The constructor checks the connection and builds one plug-in catalog, and every client lookup
 * reuses that catalog. Each Search makes a new TransferClientPluginService and records it so that
 * Dispose can release it. From those services CreateTransferClient picks a client by id,
 * CreateTransferClientAsync walks a strategy's ordered candidates through their support checks,
 * and ConnectionChecksAsync runs every client's connection check. Version and workspace reads
 * build a fresh ServiceFactory on each call. The shorter overloads fill in a new
 * ClientConfiguration, the default strategy, the connection's workspace or CancellationToken.None.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// The public start of the transfer clients: finds the installed clients (the plug-in folder's transfer
	/// assemblies, <see cref="GlobalSettings"/>) and hands out the server look-ups for one Relativity connection.
	/// </summary>
	/// <remarks>
	/// The clients are built by the plug-in service's container, which disposes of them: they live until the host
	/// is disposed.
	/// </remarks>
	public sealed class RelativityTransferHost : IRelativityTransferHost, ITransferClientFactory
	{
		/// <summary>
		/// It is never null, and it is handed to the catalog, the plug-in services, the service
		/// factories and the file storage searches.
		/// </summary>
		private readonly ITransferLog log;
		/// <summary>
		/// Shared by every plug-in service that Search creates, so Dispose releases it only after
		/// those services.
		/// </summary>
		private readonly DirectoryCatalog2 catalog;
		/// <summary>
		/// Holds every plug-in service that Search has created, and with it the clients they built;
		/// Search and Dispose lock it.
		/// </summary>
		private readonly List<TransferClientPluginService> pluginServices = new List<TransferClientPluginService>();
		/// <summary>
		/// Set once Dispose has run, so that a second call does nothing.
		/// </summary>
		private bool disposed;

		/// <summary>
		/// Takes a NullTransferLog, so callers that pass no log still get a non-null one.
		/// </summary>
		public RelativityTransferHost(RelativityConnectionInfo connectionInfo)
			: this(connectionInfo, new NullTransferLog())
		{
		}

		public RelativityTransferHost(RelativityConnectionInfo connectionInfo, ITransferLog log)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			// A host is required, and Clear builds its cache key from it.
			if (connectionInfo.Host == null)
			{
				throw new ArgumentException(CoreStrings.RelativityConnectionHostArgumentExceptionMessage, nameof(connectionInfo));
			}

			if (connectionInfo.Credential == null)
			{
				throw new ArgumentException(CoreStrings.RelativityConnectionCredentialsArgumentExceptionMessage, nameof(connectionInfo));
			}

			// Checked after the connection, so when both arguments are null the exception names
			// connectionInfo.
			this.log = log ?? throw new ArgumentNullException(nameof(log));
			this.ConnectionInfo = connectionInfo;
			// Nothing is searched yet; the catalog is first used by the first Search.
			this.catalog = new DirectoryCatalog2(log);
		}

		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Removes what the services cached for this host's server (versions, workspaces, settings, credentials).
		/// </summary>
		public void Clear()
		{
			// The upper-cased host with a leading dot is what the cache keys are matched against,
			// case-sensitively; for a host whose text is "abc", every key containing ".ABC" is
			// removed.
			string host = "." + this.ConnectionInfo.Host.ToString().ToUpperInvariant();
			// ToList takes a copy of the matching keys, so the cache is not changed while it is
			// being enumerated.
			foreach (string key in TransferCache.Default.Where(x => x.Key.Contains(host)).Select(x => x.Key).ToList())
			{
				TransferCache.Default.Remove(key);
			}
		}

		public Task VersionCheckAsync()
		{
			return this.VersionCheckAsync(new ClientConfiguration(), CancellationToken.None);
		}

		public Task VersionCheckAsync(CancellationToken token)
		{
			return this.VersionCheckAsync(new ClientConfiguration(), token);
		}

		public Task VersionCheckAsync(ClientConfiguration configuration)
		{
			return this.VersionCheckAsync(configuration, CancellationToken.None);
		}

		/// <summary>
		/// Reads the instance's version; a server that does not answer it fails with the version service's exception.
		/// </summary>
		public Task VersionCheckAsync(ClientConfiguration configuration, CancellationToken token)
		{
			// The call throws, or its task faults, when the version cannot be read; it does not
			// fall back to anything.
			return this.CreateServiceFactory(configuration).CreateInstanceDetailsService().GetRelativityVersionAsync(token);
		}

		public ITransferClient CreateClient(ClientConfiguration configuration)
		{
			return this.CreateTransferClient(configuration);
		}

		public Task<ITransferClient> CreateClientAsync()
		{
			return this.CreateClientAsync(new ClientConfiguration(), TransferClientStrategies.DefaultStrategy, CancellationToken.None);
		}

		public Task<ITransferClient> CreateClientAsync(CancellationToken token)
		{
			return this.CreateClientAsync(new ClientConfiguration(), TransferClientStrategies.DefaultStrategy, token);
		}

		public Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration)
		{
			return this.CreateClientAsync(configuration, TransferClientStrategies.DefaultStrategy, CancellationToken.None);
		}

		public Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration, CancellationToken token)
		{
			return this.CreateClientAsync(configuration, TransferClientStrategies.DefaultStrategy, token);
		}

		public Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration, ITransferClientStrategy strategy)
		{
			return this.CreateClientAsync(configuration, strategy, CancellationToken.None);
		}

		public Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration, ITransferClientStrategy strategy, CancellationToken token)
		{
			return this.CreateTransferClientAsync(configuration, strategy, token);
		}

		/// <summary>
		/// The installed client whose identifier the configuration's <see cref="ClientConfiguration.ClientId"/> names;
		/// <c>null</c> when none is installed.
		/// </summary>
		/// <exception cref="ArgumentException">The configuration names no client.</exception>
		public ITransferClient CreateTransferClient(ClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			// Without an id there is nothing to match, so this check fails fast instead of
			// returning null.
			if (configuration.ClientId == Guid.Empty)
			{
				throw new ArgumentException(CoreStrings.ClientIdArgumentExceptionMessage, nameof(configuration));
			}

			string id = configuration.ClientId.ToString();
			// Guid.ToString writes lower-case hex, so the case-insensitive comparison also matches
			// metadata ids written in upper case. Value builds only the client that matched.
			return this.Search(configuration).FirstOrDefault(x => string.Equals(x.Metadata.Id, id, StringComparison.OrdinalIgnoreCase))?.Value;
		}

		/// <summary>
		/// The first of the strategy's candidates whose support check passes (a check that throws a
		/// <see cref="TransferException"/> does not); <c>null</c> when none does.
		/// </summary>
		public async Task<ITransferClient> CreateTransferClientAsync(ClientConfiguration configuration, ITransferClientStrategy strategy, CancellationToken token)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (strategy == null)
			{
				throw new ArgumentNullException(nameof(strategy));
			}

			List<Lazy<ITransferClient, ITransferClientMetadata>> clients = this.Search(configuration);
			// The strategy orders the metadata of the clients found; it must return the same
			// metadata objects it was given.
			foreach (ITransferClientMetadata candidate in strategy.GetSortedCandidates(this.ConnectionInfo, clients.Select(x => x.Metadata)))
			{
				// Matching is by reference, so a candidate that is not one of the given metadata
				// objects makes First throw an InvalidOperationException.
				ITransferClient client = clients.First(x => x.Metadata == candidate).Value;
				try
				{
					// Only TransferException is caught below, so a cancellation or any other
					// failure stops the loop and reaches the caller.
					ISupportCheckResult support = await client.SupportCheckAsync(token).ConfigureAwait(false);
					if (support.IsSupported)
					{
						return client;
					}

					// An unsupported client is logged and the next candidate is tried.
					this.log.LogWarning("The {ClientName} transfer client is not supported: {ErrorMessage}", client.DisplayName, support.ErrorMessage);
				}
				catch (TransferException e)
				{
					this.log.LogWarning(e, "The {ClientName} transfer client's support check failed.", client.DisplayName);
				}
			}

			// Also reached when no clients are installed or the strategy returns no candidates.
			return null;
		}

		public Task<Workspace> GetWorkspaceAsync()
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, new ClientConfiguration(), CancellationToken.None);
		}

		public Task<Workspace> GetWorkspaceAsync(CancellationToken token)
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, new ClientConfiguration(), token);
		}

		public Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, CancellationToken token)
		{
			return this.GetWorkspaceAsync(workspaceArtifactId, new ClientConfiguration(), token);
		}

		public Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, ClientConfiguration configuration, CancellationToken token)
		{
			return this.CreateServiceFactory(configuration).CreateWorkspaceService().GetWorkspaceAsync(workspaceArtifactId, token);
		}

		public Task<Workspace> GetWorkspaceAsync(ClientConfiguration configuration)
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, configuration, CancellationToken.None);
		}

		public Task<Workspace> GetWorkspaceAsync(ClientConfiguration configuration, CancellationToken token)
		{
			return this.GetWorkspaceAsync(this.ConnectionInfo.WorkspaceId, configuration, token);
		}

		public IFileStorageSearch CreateFileStorageSearch()
		{
			return this.CreateFileStorageSearch(new ClientConfiguration());
		}

		public IFileStorageSearch CreateFileStorageSearch(int maxRetryAttempts, double timeoutSeconds)
		{
			// For example, (3, 30) gives MaxHttpRetryAttempts 3 and HttpTimeoutSeconds 30; every
			// other setting keeps its default.
			return this.CreateFileStorageSearch(new ClientConfiguration { MaxHttpRetryAttempts = maxRetryAttempts, HttpTimeoutSeconds = timeoutSeconds });
		}

		public IFileStorageSearch CreateFileStorageSearch(ClientConfiguration configuration)
		{
			// The search is not recorded in pluginServices, so disposing the host does not release
			// it.
			return new FileStorageSearch(this.ConnectionInfo, configuration, this.log);
		}

		public Task<IEnumerable<IConnectionCheckResult>> ConnectionChecksAsync(DiagnosticsConfiguration configuration)
		{
			return this.ConnectionChecksAsync(configuration, CancellationToken.None);
		}

		/// <summary>
		/// Each installed client's connection check on the configuration's context; a check that throws a
		/// <see cref="TransferException"/> (e.g. a client that cannot configure itself) is that client's failed result.
		/// </summary>
		public async Task<IEnumerable<IConnectionCheckResult>> ConnectionChecksAsync(DiagnosticsConfiguration configuration, CancellationToken token)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			// Only these five settings carry over from the diagnostics configuration; all other
			// settings keep their defaults.
			var clientConfiguration = new ClientConfiguration
			{
				CookieContainer = configuration.CookieContainer,
				HttpTimeoutSeconds = configuration.HttpTimeoutSeconds,
				MaxHttpRetryAttempts = configuration.MaxHttpRetryAttempts,
				MaxJobRetryAttempts = configuration.MaxJobRetryAttempts,
				UseLegacyWebApi = configuration.UseLegacyWebApi
			};
			var results = new List<IConnectionCheckResult>();
			// Each check is awaited before the next one starts, so the results keep the order in
			// which Search returned the clients.
			foreach (Lazy<ITransferClient, ITransferClientMetadata> found in this.Search(clientConfiguration))
			{
				ITransferClient client = found.Value;
				try
				{
					results.Add(await client.ConnectionCheckAsync(configuration.Context, token).ConfigureAwait(false));
				}
				catch (TransferException e)
				{
					this.log.LogWarning(e, "The {ClientName} transfer client's connection check failed.", client.DisplayName);
					// A failed check still gives a result, marked unsuccessful and carrying the
					// client's id and the exception's message.
					results.Add(new ConnectionCheckResult { ClientId = client.Id, IsSuccessful = false, Message = e.Message });
				}
			}

			return results;
		}

		public void Dispose()
		{
			if (this.disposed)
			{
				return;
			}

			// Search takes the same lock, so it cannot add a service while the list is being
			// disposed and cleared.
			lock (this.pluginServices)
			{
				this.pluginServices.ForEach(x => x.Dispose());
				this.pluginServices.Clear();
			}

			// Disposed after the services, because they were built on it.
			this.catalog.Dispose();
			this.disposed = true;
		}

		private ServiceFactory CreateServiceFactory(ClientConfiguration configuration)
		{
			return new ServiceFactory(this.ConnectionInfo, configuration, this.log);
		}

		/// <summary>
		/// The installed clients for this connection and the configuration, from a plug-in service of their own: a
		/// later search does not dispose of the clients of an earlier one.
		/// </summary>
		private List<Lazy<ITransferClient, ITransferClientMetadata>> Search(ClientConfiguration configuration)
		{
			var service = new TransferClientPluginService(this.catalog, this.log);
			lock (this.pluginServices)
			{
				// The service is recorded before it searches, so Dispose still releases it when
				// the search throws.
				this.pluginServices.Add(service);
			}

			// The list is built now, so callers can enumerate it more than once; each client is
			// created only when its Value is first read.
			return service.Search(this.ConnectionInfo, configuration).ToList();
		}
	}
}
