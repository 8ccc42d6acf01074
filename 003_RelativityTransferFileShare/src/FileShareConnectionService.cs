/*
 * Tests whether the file share client can reach a workspace's file share, using the connection
 * test steps of ConnectionServiceBase. The pre-tests resolve the UNC path through
 * FileShareAutoConfigService and derive its parent folder, which both later tests use. The upload
 * test creates a uniquely named folder there and moves the base class's temp file into it. The
 * download test copies that file back to a local temp directory and deletes the folder, so it
 * needs the upload test to have run first on the same instance.
 */
using System;
using System.Globalization;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.FileShare.Resources;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer.FileShare
{
	public class FileShareConnectionService : ConnectionServiceBase
	{
		private readonly FileShareClientConfiguration clientConfiguration;
		private string fileShareUncPath;
		/// <summary>
		/// This name is fixed per instance, so the upload and download tests work on the same
		/// folder. The Guid keeps separate instances apart.
		/// </summary>
		private readonly string testFolder = $"ConnectionTest_{Guid.NewGuid()}\\";

		public FileShareConnectionService([NotNull] RelativityConnectionInfo connectionInfo, [NotNull] ClientConfiguration configuration, [NotNull] IFileSystemService fileSystemService, [NotNull] ITransferLog log, DiagnosticsContext context)
			: base(connectionInfo, configuration, fileSystemService, log, context)
		{
			// A configuration of another client type is wrapped in a new
			// FileShareClientConfiguration, so clientConfiguration may be a different object from
			// the base Configuration. AutoConfigureAsync copies its results back.
			this.clientConfiguration = configuration as FileShareClientConfiguration ?? new FileShareClientConfiguration(configuration);
		}

		public override string ClientDisplayName => "Direct";

		/// <summary>
		/// This matches the ClientId that FileShareClientConfiguration assigns.
		/// </summary>
		public override Guid ClientId => new Guid("0315D6C7-FF07-41E2-9C25-16573FC6B9DE");

		protected override async Task RunPreTestsAsync(CancellationToken token)
		{
			await base.RunPreTestsAsync(token).ConfigureAwait(false);

			// This must run before the substring below. It fills FileShareUncPath when the
			// configuration leaves it empty, and it throws when no path can be found.
			await this.AutoConfigureAsync(token).ConfigureAwait(false);
			// Keeps everything up to and including the last separator (a backslash, or this system's
			// own), which is the parent folder: \\server\share\EDDS1234567 gives \\server\share\. A path
			// without a separator gives an empty string.
			this.fileShareUncPath = this.clientConfiguration.FileShareUncPath.Substring(0, this.clientConfiguration.FileShareUncPath.LastIndexOfAny(new[] { '\\', System.IO.Path.DirectorySeparatorChar }) + 1);
		}

		protected override Task TestUploadAsync(CancellationToken token)
		{
			this.WriteStatusMessage(string.Format(CultureInfo.CurrentCulture, FileShareStrings.ConnectionCheckCheckingRepositoryAccessMessage, this.fileShareUncPath));

			// The status line above is written before this check, so it shows the parent folder
			// even when the configured path turns out to be empty.
			if (string.IsNullOrEmpty(this.clientConfiguration.FileShareUncPath))
			{
				throw new TransferException(FileShareStrings.PathIsNullOrEmptyExceptionMessage);
			}

			try
			{
				// determine if the existing directory exists
				if (!this.FileSystemService.DirectoryExists(this.fileShareUncPath))
				{
					this.Log.LogError(FileShareStrings.FileShareDriveNotFoundExceptionMessage, this.fileShareUncPath, LogRedaction.OnPositions(0));
					throw new TransferException("The drive or share at is not available - check logs for more details.");
				}

				// create the target directory
				var tempUnc = this.FileSystemService.Combine(this.fileShareUncPath, this.testFolder);
				this.FileSystemService.CreateDirectory(tempUnc);
				this.WriteStatusMessage(string.Format(CultureInfo.CurrentCulture, FileShareStrings.ConnectionCheckCreatedTempDirectoryMessage, tempUnc));

				// move the file from the temp path to the target unc path
				var tempFilename = this.FileSystemService.GetFileName(this.TempFile);
				var srcFile = this.TempFile;
				var destFile = this.FileSystemService.Combine(tempUnc, tempFilename);
				// This is a move, not a copy: the temp file leaves its local path, and the
				// download test finds it only in the share folder.
				this.FileSystemService.MoveFile(srcFile, destFile);

				if (!this.FileSystemService.FileExists(destFile))
				{
					throw new TransferException(FileShareStrings.ConnectionCheckUploadedFileNotFoundMessage);
				}

				this.WriteStatusMessage(string.Format(CultureInfo.CurrentCulture, FileShareStrings.ConnectionCheckCreatedTempFileMessage, destFile));

				return Task.FromResult(true);
			}
			catch (Exception)
			{
				var message = string.Format(CultureInfo.InvariantCulture, CoreStrings.ConnectionCheckUploadFailedMessage, this.ClientDisplayName);
				this.WriteStatusMessage(message);
				// The failure status is written and the original exception is rethrown unchanged.
				throw;
			}
		}

		protected override Task TestDownloadAsync(CancellationToken token)
		{
			try
			{
				// check for existing file on target path
				var tempFilename = this.FileSystemService.GetFileName(this.TempFile);
				var source = this.FileSystemService.Combine(this.FileSystemService.Combine(this.fileShareUncPath, this.testFolder), tempFilename);
				if (!this.FileSystemService.FileExists(source))
				{
					throw new TransferException(FileShareStrings.ConnectionCheckUploadedFileNotFoundMessage);
				}

				// copy file to temp path
				var source0 = this.FileSystemService.Combine(this.FileSystemService.Combine(this.fileShareUncPath, this.testFolder), tempFilename);
				var destination = this.FileSystemService.Combine(this.GetTempDirectory().Directory, tempFilename);
				// Overwrite is true, so an earlier file of that name in the temp directory does
				// not stop the copy.
				this.FileSystemService.CopyFile(source0, destination, true);
				if (!this.FileSystemService.FileExists(destination))
				{
					throw new TransferException(FileShareStrings.ConnectionCheckDownloadedFileNotFoundMessage);
				}

				this.WriteStatusMessage(FileShareStrings.ConnectionCheckDownloadedFileMessage);

				// delete target directory
				var tempUnc = this.FileSystemService.Combine(this.fileShareUncPath, this.testFolder);
				// The recursive delete removes the test folder together with the moved file.
				this.FileSystemService.DeleteDirectory(tempUnc, recursive: true);
				this.WriteStatusMessage(string.Format(CultureInfo.CurrentCulture, FileShareStrings.ConnectionCheckDeletedTempDirectoryMessage, tempUnc));

				return Task.FromResult(true);
			}
			catch (Exception)
			{
				var message = string.Format(CultureInfo.CurrentCulture, CoreStrings.ConnectionCheckDownloadFailedMessage, this.ClientDisplayName);
				this.WriteStatusMessage(message);
				throw;
			}
		}

		private async Task AutoConfigureAsync(CancellationToken token)
		{
			using (var cacheRepository = new MemoryCacheRepository(TransferCache.Default))
			{
				var autoConfigService = new FileShareAutoConfigService(cacheRepository, new WorkspaceService(this.ConnectionInfo, this.Configuration, this.Log), this.FileSystemService);
				await autoConfigService.ApplyAsync(this.clientConfiguration, token).ConfigureAwait(false);
				// Overwriting the base Configuration with the filled-in copy makes the resolved
				// UNC path visible when the two are separate objects. The cache repository is
				// disposed when this block ends.
				this.Configuration.Copy(this.clientConfiguration, true);
			}
		}
	}
}
