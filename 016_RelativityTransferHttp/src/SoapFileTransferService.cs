/*
 * Uploads and downloads single files through the file service, splitting uploads into fixed-size
 * chunks and reporting progress per chunk. The constructor creates one user manager and hands it
 * to the file service, so login state and the distributed token are shared between Login and every
 * transfer. An upload starts the remote file with BeginFillAsync, whose response supplies the
 * server file name used for all later FileFillAsync chunks. A failed later chunk triggers
 * RemoveFillAsync before the IOException is thrown. Results are returned as TransferPathResult
 * objects with timing, byte counts and status.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.Http.Extensions;

namespace Relativity.Transfer.Http
{
	/// <summary>
	/// Contract for the file transfer operations plus login and disk-space reporting, disposable
	/// because implementations own service clients.
	/// </summary>
	internal interface ISoapFileTransferService : IDisposable
	{
		/// <summary>
		///     Called to login to Relativity.
		/// </summary>
		void Login();

		/// <summary>
		///     Called to remove a temporary file if it has been written previously.
		/// </summary>
		/// <param name="workspaceId">The workspace id to use for the destination path location.</param>
		/// <param name="fileGuid">Files guid.</param>
		/// <param name="token">The cancellation token.</param>
		Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token);

		/// <summary>
		///     Called to upload a file to the specified path.
		/// </summary>
		/// <param name="path">The transfer path information to use for uploading the file.</param>
		/// <param name="token">The cancellation token.</param>
		/// <param name="progress">The progress monitor.</param>
		/// <returns>The transfer result of the upload.</returns>
		Task<TransferPathResult> UploadAsync(TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress);

		/// <summary>
		///     Called to download a file from the specified path.
		/// </summary>
		/// <param name="path">The transfer path information to use for downloading the file.</param>
		/// <param name="token">The cancellation token.</param>
		/// <param name="progress">The progress monitor.</param>
		/// <returns>The transfer result of the download.</returns>
		Task<TransferPathResult> DownloadAsync(TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress);

		/// <summary>
		///     Called to get the space report for the repository.
		/// </summary>
		/// <param name="workspaceId">The workspace id.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The report.</returns>
		Task<string> GetDiskSpaceReportAsync(int workspaceId, CancellationToken token);
	}

	internal sealed class SoapFileTransferService : ISoapFileTransferService
	{
		private readonly IFileSystemService fileSystemService;
		private readonly RelativityConnectionInfo connectionInfo;
		private readonly IUserManagerService userManagerService;
		private readonly IFileIoService fileIoService;
		/// <summary>
		/// Upload chunk size in bytes: the configured size when positive, otherwise 102400.
		/// </summary>
		private readonly int chunkSize;
		private readonly bool createDirectories;
		private bool disposed;
		private readonly ITransferLog logger;

		public SoapFileTransferService(RelativityConnectionInfo connectionInfo, Workspace workspace, HttpClientConfiguration configuration, IFileSystemService fileSystemService, ITransferLog log)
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
			// Both services below share this instance, so a token obtained by either is visible to
			// the other.
			this.userManagerService = new UserManagerService(this.connectionInfo, configuration, log);
			// Throws ArgumentNullException when workspace is null, since it is not checked above.
			this.fileIoService = new FileIoService(this.connectionInfo, workspace, configuration, this.userManagerService, log);
			this.logger = log;
			this.chunkSize = configuration.HttpChunkSize > 0 ? configuration.HttpChunkSize : 102400;
			this.createDirectories = configuration.CreateDirectories;
		}

		~SoapFileTransferService()
		{
			// Finalizer path only marks the object disposed; managed services are released only
			// through Dispose().
			this.Dispose(false);
		}

		public void Login()
		{
			this.userManagerService.Login();
		}

		public Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token)
		{
			return this.fileIoService.RemoveTempFile(workspaceId, fileGuid, token);
		}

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

			// The backslash is appended to the caller's TransferPath object itself, so the change
			// is visible after the call.
			if (!path.TargetPath.EndsWith("\\"))
			{
				path.TargetPath = path.TargetPath + "\\";
			}

			var result = new TransferPathResult
			{
				Path = path,
				Status = TransferPathStatus.InProcess,
				StartTime = DateTime.Now
			};

			if (token.IsCancellationRequested)
			{
				result.Status = TransferPathStatus.Cancelled;
				result.EndTime = DateTime.Now;
				return result;
			}

			using (var sourceStream = new FileStream(path.SourcePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				// For a 250000-byte file and 102400-byte chunks this starts at 102400; files
				// smaller than a chunk use their own length.
				int readLength = this.DetermineReadLength(sourceStream);
				string fileName = this.DetermineFileName(path);
				long totalBytes = sourceStream.Length;
				int totalChunks = TransferHelper.CalculateTotalChunks(totalBytes, this.chunkSize);
				this.logger.LogInformation($"Soap client begin to transfer the file of size: {totalBytes} with chunk size: {readLength} in {totalChunks} number of iterations.");

				for (int i = 0; i < totalChunks; i++)
				{
					if (token.IsCancellationRequested)
					{
						result.Status = TransferPathStatus.Cancelled;
						result.EndTime = DateTime.Now;
						return result;
					}

					int chunkNumber = i;
					// readLength is passed by ref and becomes the number of bytes actually read,
					// which feeds BytesTransferred below.
					byte[] fileData = this.FileData(sourceStream, chunkNumber, ref readLength);

					// The first time to write to disk.
					if (i == 0)
					{
						IoResponse response = await this.fileIoService
							.BeginFillAsync(this.connectionInfo.WorkspaceId, fileData, path.TargetPath, fileName, token)
							.ConfigureAwait(false);
						if (response.Success)
						{
							// The server may rename the file, so its returned name replaces the
							// local one for every later chunk.
							fileName = response.Filename;
						}
						else
						{
							throw new IOException(response.ErrorMessage);
						}
					}
					else
					{
						IoResponse response = await this.fileIoService.FileFillAsync(this.connectionInfo.WorkspaceId, fileData, path.TargetPath, fileName, token).ConfigureAwait(false);
						if (!response.Success)
						{
							// Removes the partly written remote file so a failed upload does not
							// leave a truncated copy.
							await this.fileIoService.RemoveFillAsync(this.connectionInfo.WorkspaceId, path.TargetPath, fileName, token).ConfigureAwait(false);
							throw new IOException(response.ErrorMessage);
						}
					}

					result.BytesTransferred += readLength;
					result.Checksum = string.Empty;

					// Report the progress back to the user.
					progress?.Report(new LargeFileProgressEventArgs(path, result.BytesTransferred, totalBytes, i + 1, totalChunks));

					// Sizes the next read to what remains: after two chunks of a 250000-byte file
					// the position is 204800, 204800+102400 exceeds the length, so the last read
					// is 45200 bytes.
					readLength = sourceStream.Position + this.chunkSize > sourceStream.Length ? Convert.ToInt32(sourceStream.Length - sourceStream.Position) : this.chunkSize;
				}

				result.EndTime = DateTime.Now;
				// A cancellation that arrives after the last chunk still marks the result
				// Cancelled even though every chunk was sent.
				result.Status = token.IsCancellationRequested ? TransferPathStatus.Cancelled : TransferPathStatus.Completed;
				return result;
			}
		}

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
				Status = TransferPathStatus.InProcess,
				StartTime = DateTime.Now
			};

			if (token.IsCancellationRequested)
			{
				result.Status = TransferPathStatus.Cancelled;
				result.EndTime = DateTime.Now;
				return result;
			}

			// The target file path comes from the TransferPath, while directory creation below
			// uses only its TargetPath and runs only when the configuration allows it.
			string targetFile = path.BuildTargetPath();
			if (this.createDirectories)
			{
				if (!Directory.Exists(path.TargetPath))
				{
					Directory.CreateDirectory(path.TargetPath);
				}
			}

			await this.fileIoService.DownloadFileAsync(targetFile, path, token, progress).ConfigureAwait(false);

			// The byte count is taken from the file on disk after the download rather than from
			// the HTTP response.
			FileItem fileItem = this.fileSystemService.GetFileItem(targetFile);

			result.BytesTransferred = fileItem.Length;
			result.EndTime = DateTime.Now;
			result.Status = token.IsCancellationRequested ? TransferPathStatus.Cancelled : TransferPathStatus.Completed;

			return result;
		}

		public async Task<string> GetDiskSpaceReportAsync(int workspaceId, CancellationToken token)
		{
			var report = new StringBuilder();
			// Each row is expected as a name and a value; for rows [Free, 10] and [Used, 5] the
			// result is "Free: 10", a newline, then "Used: 5".
			string[][] response = await this.fileIoService.GetDefaultRepositorySpaceReportAsync(workspaceId, token).ConfigureAwait(false);
			if (response != null)
			{
				foreach (string[] line in response)
				{
					if (report.Length > 0)
					{
						report.AppendLine();
					}

					// Rows with fewer than two entries add no text, though a newline is still
					// written before them once the report is non-empty.
					if (line.Length > 1)
					{
						report.AppendFormat("{0}: {1}", line[0], line[1]);
					}
				}
			}

			return report.ToString();
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing)
				{
					// The client is fully MANAGED here.
					((IDisposable)this.userManagerService)?.Dispose();
					this.fileIoService?.Dispose();
				}

				this.disposed = true;
			}
		}

		private byte[] FileData(Stream sourceStream, int chunkNumber, ref int readLength)
		{
			byte[] fileData = null;
			int bytesRead = 0;
			try
			{
				fileData = new byte[readLength];

				// Read the file chunk from the stream.
				bytesRead = sourceStream.Read(fileData, 0, readLength);
				// The caller's length is replaced with the count read, which can be smaller than
				// the buffer at the end of the stream.
				readLength = bytesRead;
			}
			catch (OverflowException)
			{
				// Logs the chunk number, requested and read byte counts and buffer state, then
				// rethrows the same exception.
				this.logger.LogInformation(string.Format("Iteration (chunk number): {0}", chunkNumber));
				this.logger.LogInformation(string.Format("Bytes that were supposed to be read from the file stream: {0}", readLength));
				this.logger.LogInformation(string.Format("Bytes that were read from the file stream:: {0}", bytesRead));
				this.logger.LogInformation(fileData != null ? $"Buffer size: {fileData.Length}" : "Buffer was not initialized.");
				throw;
			}

			return fileData;
		}

		private int DetermineReadLength(Stream sourceStream)
		{
			int readLength = this.chunkSize;

			// Adjust the read length if the file being transferred is smaller than default network chunk size.
			if (sourceStream.Length < this.chunkSize)
			{
				// The conversion stays in range because the length is already below the int chunk
				// size.
				readLength = Convert.ToInt32(sourceStream.Length);
			}

			return readLength;
		}

		private string DetermineFileName(TransferPath path)
		{
			// Determine the file name from the path or the source path
			if (!string.IsNullOrEmpty(path.TargetFileName))
			{
				return path.TargetFileName;
			}

			// Used when no explicit target name is set; a new GUID is the last fallback so an
			// upload always has a file name.
			string name = this.fileSystemService.GetFileName(path.TargetPath);
			if (!string.IsNullOrEmpty(name))
			{
				return name;
			}

			return Guid.NewGuid().ToString();
		}
	}
}
