/*
 * Exposes remote file operations and downloads through Kepler proxies behind the IFileIoService
 * contract. Each public operation makes a fresh correlation id and builds a Polly wait-and-retry
 * policy that retries any exception with exponential backoff. Every attempt creates a new proxy,
 * calls it, and disposes it. Fill calls turn the SDK response into the local IoResponse. Downloads
 * pick a Kepler stream by export type, then copy it into a new local file. The copy is either one
 * plain copy or a chunked copy that reports progress, using a buffer of httpChunkSize bytes.
 */
using System;
using System.IO;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.DataTransfer.Legacy.SDK.ImportExport.V1;
using Relativity.DataTransfer.Legacy.SDK.ImportExport.V1.Models;
using Relativity.Kepler.Transport;
using Relativity.Transfer.Kepler;

namespace Relativity.Transfer.Http.Kepler
{
	/// <summary>
	/// The file IO service.
	/// </summary>
	internal sealed class FileIoKeplerService : KeplerServiceBase, IFileIoService
	{
		/// <summary>
		/// The chunk size.
		/// </summary>
		private readonly int httpChunkSize;

		/// <inheritdoc />
		public FileIoKeplerService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
			// Copied once at construction, so the buffer size used by the chunked download stays
			// fixed for this instance.
			this.httpChunkSize = configuration.HttpChunkSize;
		}

		/// <inheritdoc />
		int IFileIoService.MaxRetryAttempts
		{
			get
			{
				// Forwards to the base class property, which each retry policy reads when the
				// policy is built, so a new value only affects calls made after it is set.
				return this.MaxRetryAttempts;
			}

			set
			{
				this.MaxRetryAttempts = value;
			}
		}

		/// <inheritdoc />
		public void Dispose()
		{
			// ignore
		}

		/// <summary>
		/// Get the default repository space report.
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
		public Task<string[][]> GetDefaultRepositorySpaceReportAsync(int workspaceId, CancellationToken token)
		{
			// Checked before any policy is built, and the method is not async, so an invalid id
			// throws straight to the caller instead of through the returned task.
			if (workspaceId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			// One id per call, shared by every retry attempt and sent to the service, so the log
			// lines of all attempts can be matched to one request.
			var correlationId = Guid.NewGuid().ToString();
			// Waits 2^n seconds before retry n: 2, 4, then 8 seconds for three retries.
			// MaxRetryAttempts counts retries, so 3 gives up to four attempts and 0 gives one
			// attempt.
			var policy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
						{
							// Logged once per retry, before the wait; the exception from the final
							// attempt is not logged here and propagates to the caller.
							this.Log.LogError(exception, $"[{correlationId}] Get default repository space report - retry span: {span}");
						});

			// The token goes only to the policy; the Kepler call receives no token, so
			// cancellation acts on the policy's waits and attempts, not inside a running request.
			return policy.ExecuteAsync(
				async ct =>
				{
					// A new proxy per attempt, disposed when the attempt ends, so a retry never
					// reuses the proxy of a failed attempt.
					using (IFileIOService service = this.CreateProxy<IFileIOService>())
					{
						return await service.GetDefaultRepositorySpaceReportAsync(workspaceId, correlationId).ConfigureAwait(false);
					}
				},
				token);
		}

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
		public Task<IoResponse> BeginFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
		{
			var correlationId = Guid.NewGuid().ToString();
			var policy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
						{
							this.Log.LogError(exception, $"[{correlationId}] Begin Fill - retry span: {span}");
						});

			return policy.ExecuteAsync(
				async ct =>
				{
					using (IFileIOService service = this.CreateProxy<IFileIOService>())
					{
						var e = await service.BeginFillAsync(workspaceId, data, targetPath, fileName, correlationId).ConfigureAwait(false);
						// Only the four copied fields reach the caller, so callers do not depend
						// on the SDK model type.
						return Convert(e);
					}
				},
				token);
		}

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
		public Task<IoResponse> FileFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
		{
			var correlationId = Guid.NewGuid().ToString();
			var policy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
						{
							this.Log.LogError(exception, $"[{correlationId}] File Fill - retry span: {span}");
						});

			return policy.ExecuteAsync(
				async ct =>
				{
					using (IFileIOService service = this.CreateProxy<IFileIOService>())
					{
						// The service takes targetPath and fileName before data here, which is a
						// different order from BeginFillAsync above.
						var e = await service.FileFillAsync(workspaceId, targetPath, fileName, data, correlationId).ConfigureAwait(false);
						return Convert(e);
					}
				},
				token);
		}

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
		public Task RemoveFillAsync(int workspaceId, string targetPath, string fileGuid, CancellationToken token)
		{
			if (workspaceId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			// A null or empty target path raises ArgumentNullException, while an empty file guid
			// below raises ArgumentOutOfRangeException.
			if (string.IsNullOrEmpty(targetPath))
			{
				throw new ArgumentNullException(nameof(targetPath));
			}

			if (string.IsNullOrEmpty(fileGuid))
			{
				throw new ArgumentOutOfRangeException(nameof(fileGuid));
			}

			var correlationId = Guid.NewGuid().ToString();
			var policy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
						{
							this.Log.LogError(exception, $"[{correlationId}] Remove Fill - retry span: {span}");
						});

			return policy.ExecuteAsync(
				async ct =>
				{
					using (IFileIOService service = this.CreateProxy<IFileIOService>())
					{
						await service.RemoveFillAsync(workspaceId, targetPath, fileGuid, correlationId).ConfigureAwait(false);
					}
				},
				token);
		}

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
		public Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token)
		{
			if (workspaceId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			if (string.IsNullOrEmpty(fileGuid))
			{
				throw new ArgumentOutOfRangeException(nameof(fileGuid));
			}

			var correlationId = Guid.NewGuid().ToString();
			var policy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
						{
							this.Log.LogError(exception, $"[{correlationId}] Remove temp file - retry span: {span}");
						});

			return policy.ExecuteAsync(
				async ct =>
				{
					using (IFileIOService service = this.CreateProxy<IFileIOService>())
					{
						await service.RemoveTempFileAsync(workspaceId, fileGuid, correlationId).ConfigureAwait(false);
					}
				},
				token);
		}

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
		public async Task DownloadFileAsync(string targetFile, TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress)
		{
			// The method is async, so unlike the checks in the methods above, these argument
			// exceptions surface through the returned task.
			if (string.IsNullOrEmpty(targetFile))
			{
				throw new ArgumentNullException(nameof(targetFile));
			}

			// Reads the export type, artifact ids and remote guid attached to the path; null means
			// the path carries no such data.
			var remotePathData = HttpTransferPathData.GetData(path);
			if (remotePathData == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			var correlationId = Guid.NewGuid().ToString();
			// Same backoff as the other operations; this callback form also receives the Polly
			// context, which goes unused.
			var policy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, timeSpan, context) =>
						{
							this.Log.LogError(exception, $"[{correlationId}] DownloadFile - retry span: {timeSpan}");
						});

			await policy.ExecuteAsync(
							async ct =>
							{
								// Each attempt builds its own proxy and requests the stream again,
								// so a retry restarts the whole download.
								using (IWebDistributedService distributedService = this.CreateProxy<IWebDistributedService>())
								{
									var keplerStream = await GetKeplerStreamForDownload(distributedService, remotePathData, correlationId).ConfigureAwait(false);
									// File.Create overwrites any existing file, so a retried
									// attempt writes into an empty file instead of appending to a
									// partial one.
									using (var fileStream = File.Create(targetFile))
									{
										using (var downloadStream = await GetRemoteStreamForDownload(keplerStream, correlationId).ConfigureAwait(false))
										{
											// Zero when the header is missing or not a number,
											// which sends the copy down the plain path.
											long totalRequestBytes = GetTotalRequestBytesForDownload(keplerStream, correlationId);
											// Without a progress listener or a known length,
											// progress events cannot be computed, so the stream is
											// copied in one call.
											if (progress == null || totalRequestBytes <= 0) // copy as is
											{
												await CopyFromRemoteToLocalStreamAsync(downloadStream, fileStream, correlationId).ConfigureAwait(false);
											}
											else // copy with buffering and progress reporting
											{
												// The caller's token is passed to every read and
												// write, so cancellation can stop a copy part way
												// through.
												await CopyFromToLocalStreamWithBufferAsync(path, progress, totalRequestBytes, downloadStream, fileStream, correlationId, token).ConfigureAwait(false);
											}
										}
									}
								}
							},
							token)
						.ConfigureAwait(false);
		}

		/// <summary>
		/// Gets a Kepler stream for a download.
		/// </summary>
		/// <param name="service">
		/// The service.
		/// </param>
		/// <param name="data">
		/// The data.
		/// </param>
		/// <param name="correlationId">
		/// The correlation identifier.
		/// </param>
		/// <returns>
		/// The <see cref="Task"/>.
		/// </returns>
		private async Task<IKeplerStream> GetKeplerStreamForDownload(IWebDistributedService service, HttpTransferPathData data, string correlationId)
		{
			try
			{
				// FullText and LongTextFieldArtifact both throw NotSupportedException. Unknown and
				// any other value throw ArgumentOutOfRangeException. These exceptions are logged
				// and rethrown, and the retry policy handles every exception type, so they are
				// retried with backoff like transport failures.
				switch (data.ExportType)
				{
					case ExportType.FullText:
						throw new NotSupportedException("Extracted text is downloaded using Object Manager");

					case ExportType.LongTextFieldArtifact:
						throw new NotSupportedException("Extracted text is downloaded using Object Manager");

					case ExportType.FileFieldArtifact:
						// The workspace comes from the connection info, not from the path data.
						return await service.DownloadFieldFileAsync(this.ConnectionInfo.WorkspaceId, data.ArtifactId, data.FileId, data.FileFieldArtifactId, correlationId).ConfigureAwait(false);

					// Guid.Parse throws FormatException when RemoteGuid is not a valid guid; that
					// exception is logged and rethrown by the catch below.
					case ExportType.NativeFile:
						if (data.ArtifactId == -1)
						{
							// if artifact id is -1 it is temporary file in the out folder
							return await service.DownloadTempFileAsync(this.ConnectionInfo.WorkspaceId, Guid.Parse(data.RemoteGuid), correlationId).ConfigureAwait(false);
						}

						// output view
						return await service.DownloadNativeFileAsync(this.ConnectionInfo.WorkspaceId, data.ArtifactId, Guid.Parse(data.RemoteGuid), correlationId).ConfigureAwait(false);

					default:
						throw new ArgumentOutOfRangeException();
				}
			}
			catch (Exception ex)
			{
				// Each helper logs with the correlation id and rethrows with throw; so the policy
				// and the caller receive the original exception and stack trace.
				this.Log.LogError(ex, "Error occurred during creation of Kepler download stream. CorrelationId = {CorrelationId}", correlationId);
				throw;
			}
		}

		private long GetTotalRequestBytesForDownload(IKeplerStream keplerStream, string correlationId)
		{
			try
			{
				long totalRequestBytes = 0;
				string contentLengthHeaderName = "Content-Length";
				// The null-conditional covers a missing header collection as well as a missing
				// header. Example: "1048576" gives 1048576, while "abc" fails TryParse and leaves
				// 0.
				if (keplerStream.Headers?[contentLengthHeaderName] != null)
				{
					long.TryParse(keplerStream.Headers[contentLengthHeaderName], out totalRequestBytes);
				}

				return totalRequestBytes;
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "Error occurred during obtaining total requested bytes from headers. CorrelationId = {CorrelationId}", correlationId);
				throw;
			}
		}

		private async Task<Stream> GetRemoteStreamForDownload(IKeplerStream keplerStream, string correlationId)
		{
			try
			{
				return await keplerStream.GetStreamAsync().ConfigureAwait(false);
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "Error occurred during obtaining remote stream from Kepler. CorrelationId = {CorrelationId}", correlationId);
				throw;
			}
		}

		private async Task CopyFromRemoteToLocalStreamAsync(Stream remoteStream, Stream localStream, string correlationId)
		{
			try
			{
				await remoteStream.CopyToAsync(localStream).ConfigureAwait(false);
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "Error occurred during copying from Kepler stream to local stream. CorrelationId = {CorrelationId}", correlationId);
				throw;
			}
		}

		private async Task CopyFromToLocalStreamWithBufferAsync(TransferPath path, IProgress<LargeFileProgressEventArgs> progress, long totalRequestBytes, Stream downloadStream, Stream fileStream, string correlationId, CancellationToken token)
		{
			// A new buffer per attempt, sized by the configured chunk size.
			var buffer = new byte[this.httpChunkSize];
			long totalBytesRead = 0;
			int chunkNumber = 0;
			int totalChunks = TransferHelper.CalculateTotalChunks(totalRequestBytes, buffer.Length);

			int bytesRead;
			// A read returns 0 only at the end of the stream, which ends the loop; a read may also
			// return fewer bytes than the buffer holds.
			while ((bytesRead = await ReadToBufferAsync(downloadStream, buffer, correlationId, token).ConfigureAwait(false)) != 0)
			{
				// Counts actual reads rather than fixed-size chunks, so after short reads it need
				// not match totalChunks.
				chunkNumber++;
				// Only bytesRead bytes are written, because the rest of the buffer may still hold
				// data from an earlier read.
				await WriteFromBufferAsync(fileStream, buffer, bytesRead, correlationId, token).ConfigureAwait(false);
				// Running total reported with each chunk. Example: after reads of 1,048,576 and
				// 500,000 bytes, the second report carries 1,548,576 against the header length.
				totalBytesRead += bytesRead;

				// copy file progress
				progress?.Report(new LargeFileProgressEventArgs(path, totalBytesRead, totalRequestBytes, chunkNumber, totalChunks));
			}
		}

		private async Task<int> ReadToBufferAsync(Stream downloadStream, byte[] buffer, string correlationId, CancellationToken token)
		{
			try
			{
				return await downloadStream.ReadAsync(buffer, 0, buffer.Length, token).ConfigureAwait(false);
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "Error occurred during reading from Kepler stream to buffer. CorrelationId = {CorrelationId}", correlationId);
				throw;
			}
		}

		private async Task WriteFromBufferAsync(Stream fileStream, byte[] buffer, int bytesRead, string correlationId, CancellationToken token)
		{
			try
			{
				await fileStream.WriteAsync(buffer, 0, bytesRead, token).ConfigureAwait(false);
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "Error occurred during writing to local stream from buffer. CorrelationId = {CorrelationId}", correlationId);
				throw;
			}
		}

		/// <summary>
		/// Copies ErrorMessage, ErrorText, Filename and Success field by field; a null response
		/// throws NullReferenceException here, inside the retried attempt.
		/// </summary>
		private IoResponse Convert(Relativity.DataTransfer.Legacy.SDK.ImportExport.V1.Models.IoResponse response)
		{
			return new IoResponse()
			{
				ErrorMessage = response.ErrorMessage,
				ErrorText = response.ErrorText,
				Filename = response.Filename,
				Success = response.Success,
			};
		}
	}
}
