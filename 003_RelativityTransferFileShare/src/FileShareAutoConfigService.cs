using System;
using System.Globalization;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.FileShare.Resources;

namespace Relativity.Transfer.FileShare
{
	/// <summary>
	/// Resolves the UNC path in this order: an explicit fileshare-unc-path, the target file share
	/// URL, a cached entry for this workspace and host, then the workspace's default file share
	/// joined with "EDDS" plus its artifact id. The result always goes back into the cache and the
	/// configuration.
	/// </summary>
	internal class FileShareAutoConfigService
	{
		private readonly IObjectCacheRepository cacheRepository;
		private readonly IWorkspaceService workspaceService;
		private readonly IFileSystemService fileSystemService;

		public FileShareAutoConfigService([NotNull] IObjectCacheRepository cacheRepository, [NotNull] IWorkspaceService workspaceService, [NotNull] IFileSystemService fileSystemService)
		{
			if (cacheRepository == null)
			{
				throw new ArgumentNullException("cacheRepository");
			}
			if (workspaceService == null)
			{
				throw new ArgumentNullException("workspaceService");
			}
			if (fileSystemService == null)
			{
				throw new ArgumentNullException("fileSystemService");
			}

			this.cacheRepository = cacheRepository;
			this.workspaceService = workspaceService;
			this.fileSystemService = fileSystemService;
		}

		public async Task ApplyAsync([NotNull] FileShareClientConfiguration configuration, CancellationToken token)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			// Cancellation before any lookup returns without throwing and leaves the configuration
			// untouched.
			if (token.IsCancellationRequested)
			{
				return;
			}

			// The key is built even when an override is present, so a null host throws here
			// whichever source is used.
			string key = FileShareMemoryCacheKeys.CreateFileShareConnectionInfoKey(this.workspaceService.ConnectionInfo);

			// An empty TargetFileShare URL makes FileShareConnectionInfo throw
			// ArgumentNullException.
			FileShareConnectionInfo connection;
			// get via file share path
			if (!string.IsNullOrEmpty(configuration.FileShareUncPath))
			{
				// if the default config has it defined, then use it
				connection = new FileShareConnectionInfo(configuration.FileShareUncPath);
			}
			// get from storage
			else if (configuration.TargetFileShare != null)
			{
				// if the default config has it defined, then use it
				connection = new FileShareConnectionInfo(configuration.TargetFileShare.Url);
			}
			// get via the workspace and cache lookups, otherwise derive via workspace artifact id convention
			else
			{
				// check the cache for previously retrieved info
				connection = this.cacheRepository.SelectByKey<FileShareConnectionInfo>(key);
				if (connection == null)
				{
					// check the workspace for info
					var workspace = await this.workspaceService.GetWorkspaceAsync(token).ConfigureAwait(false);
					if (workspace == null)
					{
						throw new TransferException(string.Format(CultureInfo.InvariantCulture, FileShareStrings.UnableToRetrieveWorkspaceExceptionMessage, this.workspaceService.ConnectionInfo.WorkspaceId), fatal: true);
					}
					// For a default path \\server\share and artifact id 1234567 the result is
					// \\server\share\EDDS1234567.
					if (string.IsNullOrEmpty(workspace.DefaultFileShareUncPath))
					{
						throw new TransferException(string.Format(CultureInfo.InvariantCulture, FileShareStrings.DefaultFileShareRepoHasNotBeenDefinedExceptionMessage, this.workspaceService.ConnectionInfo.WorkspaceId), fatal: true);
					}

					// combine with default unc conventions
					connection = new FileShareConnectionInfo(this.fileSystemService.Combine(workspace.DefaultFileShareUncPath, $"EDDS{workspace.ArtifactId}"));
				}
			}

			// cache the lookup for future calls
			this.cacheRepository.Upsert(key, connection);

			// Overrides are cached as well, so a later call for the same workspace and host
			// without one can reuse them.
			configuration.FileShareUncPath = connection.FileShareUncPath;
		}
	}
}
