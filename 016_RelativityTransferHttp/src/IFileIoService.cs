using System;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.Http
{
	/// <summary>
	/// The FileIO interface.
	/// </summary>
	internal interface IFileIoService : IDisposable
	{
		/// <summary>
		/// Gets or sets the max retry count.
		/// </summary>
		int MaxRetryAttempts { get; set; }

		/// <summary>
		/// The get default repository space report.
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
		Task<string[][]> GetDefaultRepositorySpaceReportAsync(int workspaceId, CancellationToken token);

		/// <summary>
		/// The begin fill.
		/// </summary>
		/// <param name="workspaceId">
		/// The workspace id.
		/// </param>
		/// <param name="data">
		/// The data.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		/// <param name="fileName">
		/// The file name.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		Task<IoResponse> BeginFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token);

		/// <summary>
		/// The file fill.
		/// </summary>
		/// <param name="workspaceId">
		/// The workspace id.
		/// </param>
		/// <param name="data">
		/// The data.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
		/// </param>
		/// <param name="fileName">
		/// The file name.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		Task<IoResponse> FileFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token);

		/// <summary>
		/// The remove fill.
		/// </summary>
		/// <param name="workspaceId">
		/// The workspace id.
		/// </param>
		/// <param name="targetPath">
		/// The target path.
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
		Task RemoveFillAsync(int workspaceId, string targetPath, string fileGuid, CancellationToken token);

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
		/// The download file.
		/// </summary>
		/// <param name="targetFile">
		/// The target file.
		/// </param>
		/// <param name="path">
		/// The path.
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
		Task DownloadFileAsync(string targetFile, TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress);
	}
}
