/*
 * Runs the Web client's connection check through one FileTransferService built in the constructor.
 * The pre-test step checks ports and logs in, the upload and download tests send a temporary file
 * to the workspace's default file share and fetch it back under the same TempFileId, and the ports
 * test adds a repository disk-space report.
 */
using Relativity.Transfer.Http.Resources;
using System;
using System.Globalization;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.Http
{
	public class HttpConnectionService : ConnectionServiceBase
	{
		readonly IFileTransferService fileTransferService;
		readonly Workspace workspace;

		public HttpConnectionService(RelativityConnectionInfo connectionInfo,
			Workspace workspace,
			ClientConfiguration configuration,
			IFileSystemService fileSystemService,
			ITransferLog log,
			DiagnosticsContext context) : base(connectionInfo, configuration, fileSystemService, log, context)
		{
			if (workspace == null)
			{
				throw new ArgumentNullException(nameof(workspace));
			}
			this.workspace = workspace;
			// A configuration that is not already an HttpClientConfiguration is wrapped, which
			// copies its settings and adds the create-directories default only where missing; the
			// base class's FileSystemService property is passed, not the parameter.
			this.fileTransferService = new FileTransferService(connectionInfo, workspace, (configuration as HttpClientConfiguration) ?? new HttpClientConfiguration(configuration), FileSystemService, log);
		}

		public override string ClientDisplayName => "Web";

		public override Guid ClientId => new Guid("18F9E382-288C-4B6D-8AE8-FBA4D88CD841");

		protected override async Task RunPreTestsAsync(CancellationToken token)
		{
			// Calls the base ports test directly, so the disk-space report in the override below
			// is not part of this step; login happens only if the ports test does not throw.
			await base.RunPortsTestAsync(token).ConfigureAwait(false);

			this.fileTransferService.Login();
		}

		protected override async Task TestUploadAsync(CancellationToken token)
		{
			var transferPath = new TransferPath
			{
				SourcePath = TempFile,
				TargetPath = workspace.DefaultFileShareUncPath,
				TargetFileName = TempFileId.ToString(),
				Direction = TransferDirection.Upload
			};

			// No progress reporter is passed, and any status other than Successful, Canceled
			// included, fails the check.
			TransferPathResult transferResult = await this.fileTransferService.UploadAsync(transferPath, token, null).ConfigureAwait(false);

			if (transferResult.Status != TransferPathStatus.Successful)
			{
				throw new TransferException(string.Format(CultureInfo.CurrentCulture, HttpStrings.ConnectionCheckUploadFailedMessage, ClientDisplayName, transferResult.Status));
			}
		}

		protected override async Task TestDownloadAsync(CancellationToken token)
		{
			var transferPath = new TransferPath
			{
				SourcePath = TempFileId.ToString(),
				TargetPath = GetTempDirectory().Directory,
				TargetFileName = TempFileId.ToString(),
				Direction = TransferDirection.Download
			};

			// The artifact and field ids are all -1, and RemoteGuid carries TempFileId, the same
			// name the upload test gave the file.
			transferPath.AddData(
				"HttpTransferPathData",
				new HttpTransferPathData { ExportType = ExportType.NativeFile, ArtifactId = -1, FileFieldArtifactId = -1, LongTextFieldArtifactId = -1, RemoteGuid = TempFileId.ToString() });

			TransferPathResult transferResult = await this.fileTransferService.DownloadAsync(transferPath, token, null).ConfigureAwait(false);

			if (transferResult.Status != TransferPathStatus.Successful)
			{
				throw new TransferException(string.Format(CultureInfo.CurrentCulture, HttpStrings.ConnectionCheckDownloadFailedMessage, ClientDisplayName, transferResult.Status));
			}

			// Check local file to ensure it exists.
			string downloadedFileLocation = FileSystemService.Combine(GetTempDirectory().Directory, TempFileId.ToString());
			if (!FileSystemService.FileExists(downloadedFileLocation))
			{
				throw new TransferException(HttpStrings.ConnectionCheckDownloadedFileNotFoundMessage);
			}

			// Attempt to delete the temporary file we uploaded earlier.
			try
			{
				await this.fileTransferService.RemoveTempFile(ConnectionInfo.WorkspaceId, TempFileId.ToString(), token).ConfigureAwait(false);
			}
			catch (Exception ex)
			{
				// A failed delete only logs a warning, with the exception message redacted, and
				// writes a status line; the check itself still passes.
				Log.LogWarning(HttpStrings.ConnectionCheckDeleteFileMessage, ex.Message, LogRedaction.OnPositions(0));
				WriteStatusMessage(" Unable to delete file in repository - check logs for more details.");
			}
		}

		protected override async Task RunPortsTestAsync(CancellationToken token)
		{
			// Only failures of the disk report are wrapped in a TransferException; an exception
			// from the base ports test propagates unchanged.
			await base.RunPortsTestAsync(token).ConfigureAwait(false);

			WriteStatusMessage(HttpStrings.ConnectionCheckGetDriveInfoMessage);
			try
			{
				string diskSpaceReport = await this.fileTransferService.GetDiskSpaceReportAsync(ConnectionInfo.WorkspaceId, token).ConfigureAwait(false);
				WriteStatusMessage(HttpStrings.ConnectionCheckSuccessfulMessage);
				// Splitting on each newline character with RemoveEmptyEntries drops the empty
				// piece between carriage return and line feed, so each report line prints once,
				// tab-indented.
				string[] reports = diskSpaceReport.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
				foreach (string item in reports)
				{
					WriteStatusMessage("\t" + item);
				}
			}
			catch (Exception e)
			{
				throw new TransferException(HttpStrings.ConnectionCheckErrorMessage, e);
			}
		}
	}
}
