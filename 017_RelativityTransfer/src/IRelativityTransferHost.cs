/*
 * Declares the disposable contract for working against the Relativity connection exposed by
 * ConnectionInfo. It offers version checks, transfer-client creation, workspace lookup,
 * file-storage search creation and connection diagnostics, each in several overloads. The
 * overloads differ by an optional ClientConfiguration, CancellationToken, strategy or workspace
 * id. Nothing here fixes their defaults or a required call order.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer
{
    public interface IRelativityTransferHost : IDisposable
	{
		RelativityConnectionInfo ConnectionInfo { get; }
		void Clear();
		Task VersionCheckAsync();
		Task VersionCheckAsync(CancellationToken token);
		Task VersionCheckAsync(ClientConfiguration configuration);
		Task VersionCheckAsync(ClientConfiguration configuration, CancellationToken token);
		/// <summary>
		/// The only synchronous client factory; every other creation overload returns a task, and
		/// two of them also take an ITransferClientStrategy.
		/// </summary>
		ITransferClient CreateClient(ClientConfiguration configuration);
		Task<ITransferClient> CreateClientAsync();
		Task<ITransferClient> CreateClientAsync(CancellationToken token);
		Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration);
		Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration, CancellationToken token);
		Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration, ITransferClientStrategy strategy);
		Task<ITransferClient> CreateClientAsync(ClientConfiguration configuration, ITransferClientStrategy strategy, CancellationToken token);
		Task<Workspace> GetWorkspaceAsync();
		Task<Workspace> GetWorkspaceAsync(CancellationToken token);
		/// <summary>
		/// Only these two lookups take an explicit workspace artifact id.
		/// </summary>
		Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, CancellationToken token);
		Task<Workspace> GetWorkspaceAsync(int workspaceArtifactId, ClientConfiguration configuration, CancellationToken token);
		Task<Workspace> GetWorkspaceAsync(ClientConfiguration configuration);
		Task<Workspace> GetWorkspaceAsync(ClientConfiguration configuration, CancellationToken token);
		IFileStorageSearch CreateFileStorageSearch();
		/// <summary>
		/// Takes retry count and timeout as plain numbers rather than a ClientConfiguration.
		/// </summary>
		IFileStorageSearch CreateFileStorageSearch(int maxRetryAttempts, double timeoutSeconds);
		IFileStorageSearch CreateFileStorageSearch(ClientConfiguration configuration);
		Task<IEnumerable<IConnectionCheckResult>> ConnectionChecksAsync(DiagnosticsConfiguration configuration);
		Task<IEnumerable<IConnectionCheckResult>> ConnectionChecksAsync(DiagnosticsConfiguration configuration, CancellationToken token);
	}
}
