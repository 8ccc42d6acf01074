using System;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.Http
{
	/// <summary>
	/// The file transfer service interface.
	/// </summary>
	internal interface IFileTransferService : IDisposable
	{
		/// <summary>
		/// Performs Relativity Login.
		/// </summary>
		void Login();

		/// <summary>
		/// The remove temp file.
		/// </summary>
		/// <param name="workspaceId">
		/// The workspace id.
		/// </param>
		/// <param name="fileGuid">
		/// The file guid.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token);

		/// <summary>
		/// Upload a file.
		/// </summary>
		/// <param name="path">
		/// The path containing Server Settings, the Source Path to the file to upload, and the Target path to store the file.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <param name="progress">
		/// The progress.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		Task<TransferPathResult> UploadAsync(TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress);

		/// <summary>
		/// Download a file.
		/// </summary>
		/// <param name="path">
		/// The path containing Server Settings, the Source Path to the file to download, and the Target path to store the file.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <param name="progress">
		/// The progress.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		Task<TransferPathResult> DownloadAsync(TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress);

		/// <summary>
		/// Gets ratio-based disk space report (total number and free space) for the Repository Set that is default for the Workspace.
		/// </summary>
		/// <param name="workspaceId">
		/// The workspace id.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		Task<string> GetDiskSpaceReportAsync(int workspaceId, CancellationToken token);
	}
}
