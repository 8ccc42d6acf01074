using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Http.Extensions;

namespace Relativity.Transfer.Http
{
	/// <summary>
	/// Transfers one file at a time through the workspace file I/O service, uploading in fixed-size
	/// chunks and downloading whole files; owns the user manager and file I/O services it creates
	/// and disposes them.
	/// </summary>
	internal sealed class FileTransferService : IFileTransferService, IDisposable
	{
		private readonly IFileSystemService fileSystemService;
		private readonly RelativityConnectionInfo connectionInfo;
		private readonly IUserManagerService userManagerService;
		private readonly IFileIoService fileIoService;
		private readonly int chunkSize;
		private readonly bool createDirectories;
		private bool disposed;
		private readonly ITransferLog logger;

		public FileTransferService(RelativityConnectionInfo connectionInfo, Workspace workspace, HttpClientConfiguration configuration, IFileSystemService fileSystemService, ITransferLog log)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}
			if (fileSystemService == null)
			{
				throw new ArgumentNullException(nameof(fileSystemService));
			}
			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.connectionInfo = connectionInfo;
			this.fileSystemService = fileSystemService;
			var services = new HttpServiceFactory(connectionInfo, configuration, log);
			this.userManagerService = services.CreateUserManagerService();
			this.fileIoService = services.CreateFileIoService(workspace);
			this.logger = log;
			// A zero or negative configured chunk size falls back to 102400 bytes, so the chunk
			// count below never divides by zero.
			this.chunkSize = configuration.HttpChunkSize > 0
				? configuration.HttpChunkSize
				: 102400; // 100 KB
			this.createDirectories = configuration.CreateDirectories;
		}

		/// <summary>
		/// Finalizer path only marks the instance disposed; managed services are released only
		/// through Dispose().
		/// </summary>
		~FileTransferService()
		{
			this.Dispose(false);
		}

		/// <summary>
		/// Performs a login with the target resource server.
		/// </summary>
		public void Login()
		{
			this.userManagerService.Login();
		}

		#region RemoveTempFile

		/// <summary>
		/// Deletes a specific file by workspace ID and item ID from the file repository.
		/// </summary>
		/// <param name="workspaceId">The ID of the workspace that stores the file artifact.</param>
		/// <param name="fileGuid">The GUID of the file to be deleted.</param>
		/// <param name="token">The cancellation token for this transfer requests.</param>
		/// <returns>
		/// The task object representing the asynchronous operation.
		/// </returns>
		public Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token) => this.fileIoService.RemoveTempFile(workspaceId, fileGuid, token);

		#endregion RemoveTempFile

		#region Upload

		/// <summary>
		/// Uploads a specific file over HTTP or HTTPS.
		/// </summary>
		/// <param name="path">The target file path on the file system encapsulated in a <see cref="TransferPath"/> object.</param>
		/// <param name="token">The cancellation token for this transfer requests.</param>
		/// <param name="progress">Implement to report file transfer progress over HTTP or HTTPS.</param>
		/// <returns>
		/// The task object representing the asynchronous operation with a return type of <see cref="TransferPathResult"/>.
		/// </returns>
		public async Task<TransferPathResult> UploadAsync(TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}
			if (string.IsNullOrEmpty(path.TargetPath))
			{
				throw new ArgumentNullException(nameof(path.TargetPath));
			}
			// The target path must end in a backslash because the fill calls receive the directory
			// and file name separately.
			if (!path.TargetPath.EndsWith(@"\", StringComparison.Ordinal))
			{
				path.TargetPath = path.TargetPath + @"\";
			}

			var result = new TransferPathResult
			{
				Path = path,
				Status = TransferPathStatus.Transferring,
				StartTime = DateTime.Now,
			};

			// A token already cancelled returns a Cancelled result before the source file is
			// opened.
			if (token.IsCancellationRequested)
			{
				result.Status = TransferPathStatus.Canceled;
				result.EndTime = DateTime.Now;
				return result;
			}

			// FileShare.ReadWrite lets the upload read a file that another process still holds
			// open for writing.
			using (var sourceStream = new FileStream(path.SourcePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				// For a file smaller than one chunk the first read is shortened to the file
				// length, e.g. 30000 bytes with a 102400 chunk size reads 30000.
				int readLength = this.DetermineReadLength(sourceStream);
				string fileName = this.DetermineFileName(path);
				long totalBytes = sourceStream.Length;
				// An empty file gives zero chunks, so no request is sent and the result is Success
				// with zero bytes transferred.
				int totalChunks = TransferHelper.CalculateTotalChunks(totalBytes, this.chunkSize);
				this.logger.LogInformation($"Client begins to transfer the file of size: {totalBytes} with chunk size: {readLength} in {totalChunks} number of iterations.");

				for (var chunkCounter = 0; chunkCounter < totalChunks; chunkCounter++)
				{
					if (token.IsCancellationRequested)
					{
						result.Status = TransferPathStatus.Canceled;
						result.EndTime = DateTime.Now;
						return result;
					}

					// Cancellation between chunks stops the upload but leaves already sent chunks
					// on the server.
					int chunkCounterTemp = chunkCounter;
					byte[] fileData = this.FileData(sourceStream, chunkCounterTemp, ref readLength);

					// The first chunk opens the remote file; every later chunk appends to the name
					// the server returned, which can differ from the requested name.
					if (chunkCounter == 0)
					{
						var initialResponse = await this.fileIoService.BeginFillAsync(this.connectionInfo.WorkspaceId, fileData, path.TargetPath, fileName, token).ConfigureAwait(false);

						if (!initialResponse.Success)
						{
							throw new IOException(initialResponse.ErrorMessage);
						}

						// Later chunks must use the server-assigned name or they would append to a
						// different file.
						fileName = initialResponse.Filename;
					}
					else
					{
						var fillResponse = await this.fileIoService.FileFillAsync(this.connectionInfo.WorkspaceId, fileData, path.TargetPath, fileName, token).ConfigureAwait(false);

						if (!fillResponse.Success)
						{
							// A failed append removes the partial remote file before the error is
							// raised.
							await this.fileIoService.RemoveFillAsync(this.connectionInfo.WorkspaceId, path.TargetPath, fileName, token).ConfigureAwait(false);
							throw new IOException(fillResponse.ErrorMessage);
						}
					}

					// Counts the bytes actually read, not the chunk size, so the last chunk adds
					// only its remainder.
					result.BytesTransferred += readLength;
					result.Checksum = string.Empty;
					progress?.Report(new LargeFileProgressEventArgs(path, result.BytesTransferred, totalBytes, chunkCounter + 1, totalChunks));
					// Next read length is the smaller of the chunk size and the bytes left, e.g.
					// 250000 bytes at 102400 gives 102400, 102400, then 47200.
					readLength = ((sourceStream.Position + this.chunkSize) > sourceStream.Length) ? Convert.ToInt32(sourceStream.Length - sourceStream.Position) : this.chunkSize;
				}

				result.EndTime = DateTime.Now;
				result.Status = token.IsCancellationRequested ? TransferPathStatus.Canceled : TransferPathStatus.Successful;
				return result;
			}
		}

		#endregion Upload

		#region Download

		/// <summary>
		/// Downloads a specific file by workspace ID and item ID (and related fields if required).
		/// </summary>
		/// <param name="path">
		/// The target file path on the file system encapsulated in a <see cref="TransferPath"/>
		/// object along with all the required data to download from Relativity.
		/// </param>
		/// <param name="token">The cancellation token for this transfer requests.</param>
		/// <param name="progress">Implement to report file transfer progress over HTTP or HTTPS.</param>
		/// <returns>
		/// The task object representing the asynchronous operation with a return type of <see cref="TransferPathResult"/>.
		/// </returns>
		public async Task<TransferPathResult> DownloadAsync(TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}
			if (string.IsNullOrEmpty(path.TargetPath))
			{
				throw new ArgumentNullException(nameof(path.TargetPath));
			}

			var result = new TransferPathResult
			{
				Path = path,
				Status = TransferPathStatus.Transferring,
				StartTime = DateTime.Now,
			};

			if (token.IsCancellationRequested)
			{
				result.Status = TransferPathStatus.Canceled;
				result.EndTime = DateTime.Now;
				return result;
			}

			// Built before the directory check; the directory is created only when the
			// configuration allows it, otherwise a missing directory is left to the download call.
			string targetFile = path.BuildTargetPath();
			if (this.createDirectories && !Directory.Exists(path.TargetPath))
			{
				Directory.CreateDirectory(path.TargetPath);
			}

			await this.fileIoService.DownloadFileAsync(targetFile, path, token, progress).ConfigureAwait(false);
			var fileData = this.fileSystemService.GetFileItem(targetFile);
			// Bytes transferred come from the file now on disk rather than from progress reports.
			result.BytesTransferred = fileData.Length;
			result.EndTime = DateTime.Now;
			result.Status = token.IsCancellationRequested ? TransferPathStatus.Canceled : TransferPathStatus.Successful;
			return result;
		}
		#endregion Download

		/// <summary>
		/// Gets repository storage and disk space report.
		/// </summary>
		/// <param name="workspaceId">
		/// The workspace ID.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// 	</param>
		/// <returns>
		/// The <see cref="string"/> representing the disk space report.
		/// </returns>
		public async Task<string> GetDiskSpaceReportAsync(int workspaceId, CancellationToken token)
		{
			var report = new StringBuilder();
			// Each row is expected as name then value; rows with fewer than two entries are
			// skipped, and a null result yields an empty report.
			string[][] repositories = await this.fileIoService.GetDefaultRepositorySpaceReportAsync(workspaceId, token).ConfigureAwait(false);
			if (repositories != null)
			{
				foreach (var data in repositories)
				{
					// Rows are separated by new lines so callers can split the report back into
					// lines.
					if (report.Length > 0)
					{
						report.AppendLine();
					}

					if (data.Length > 1)
					{
						report.AppendFormat("{0}: {1}", data[0], data[1]);
					}
				}
			}

			return report.ToString();
		}

		#region Dispose

		/// <summary>
		/// Disposes of the current resources.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Performs clean-up operations for the current resources.
		/// </summary>
		/// <param name="disposing">
		/// Indicates whether its manually disposing.
		/// </param>
		private void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					if (this.userManagerService != null)
					{
						this.userManagerService.Dispose();
					}

					if (this.fileIoService != null)
					{
						this.fileIoService.Dispose();
					}
				}

				this.disposed = true;
			}
		}

		#endregion Dispose

		private byte[] FileData(Stream sourceStream, int chunkNumber, ref int readLength)
		{
			byte[] buffer = null;
			int nread = 0;

			try
			{
				// The whole buffer is sent as the chunk, so it holds exactly the bytes requested.
				buffer = new byte[readLength];
				nread = sourceStream.Read(buffer, 0, readLength);
				// Reports the real byte count back so the caller adds only bytes read.
				readLength = nread;
			}
			catch (OverflowException)
			{
				this.logger.LogInformation($"Iteration (chunk number): {chunkNumber}");
				this.logger.LogInformation($"Bytes that were supposed to be read from the file stream: {readLength}");
				this.logger.LogInformation($"Bytes that were read from the file stream:: {nread}");
				this.logger.LogInformation(buffer != null ? $"Buffer size: {buffer.Length}" : "Buffer was not initialized.");
				throw;
			}

			return buffer;
		}

		/// <summary>
		/// Determines the correct read length when uploading data in chunks.
		/// </summary>
		/// <param name="sourceStream">The source stream.</param>
		/// <returns>The read length to be used.</returns>
		private int DetermineReadLength(Stream sourceStream)
		{
			var readLength = this.chunkSize;
			if (sourceStream.Length < this.chunkSize)
			{
				// Safe to narrow here because the length is already below the int chunk size.
				readLength = Convert.ToInt32(sourceStream.Length);
			}

			return readLength;
		}

		/// <summary>
		/// Determines the actual file name that should be used in the target repository.
		/// </summary>
		/// <param name="path">
		/// The full transfer path for the target upload file.
		/// </param>
		/// <returns>
		/// The <see cref="string"/> representing the actual file name to use.
		/// </returns>
		private string DetermineFileName(TransferPath path)
		{
			// An explicit target file name wins, then the source file's name, then a
			// new GUID so a name is always returned.
			if (!string.IsNullOrEmpty(path.TargetFileName))
			{
				return path.TargetFileName;
			}

			string fileName = this.fileSystemService.GetFileName(path.SourcePath);
			if (!string.IsNullOrEmpty(fileName))
			{
				return fileName;
			}

			return Guid.NewGuid().ToString();
		}
	}
}
