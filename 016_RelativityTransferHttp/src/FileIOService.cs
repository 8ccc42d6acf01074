/*
 * Downloads files over HTTP and wraps the remote file service's fill, remove and space-report
 * calls, each inside an exponential-backoff retry policy. Every public operation first calls
 * Initialize, then builds a policy whose retry callback logs the failure and passes the exception
 * to CheckLogin before the next attempt. Downloads go through GetDownloadUrl, which embeds the
 * user manager's current distributed token in the query string, so the token must be obtained
 * before a URL is built. The workspace supplies the download handler path, and the connection info
 * supplies the host, credentials and application id.
 */
using System;
using System.Globalization;
using System.IO;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Polly.Retry;

namespace Relativity.Transfer.Http
{
	internal sealed class FileIoService : WebApiService, IFileIoService
	{
		/// <summary>
		/// Placeholders are host, handler path, object artifact id, file id, application
		/// (workspace) id, file field artifact id and distributed token, in the order
		/// GetDownloadUrl passes them.
		/// </summary>
		private const string DownloadFileFileArtifactUrlTemplate = "{0}{1}/Download.aspx?ObjectArtifactID={2}&FileID={3}&AppID={4}&FileFieldArtifactID={5}&AuthenticationToken={6}";

		private const string DownloadFullTextUrlTemplate = "{0}{1}/Download.aspx?ArtifactID={2}&AppID={3}&ExtractedText=True&AuthenticationToken={4}";

		private const string DownloadLongTextFieldArtifactUrlTemplate = "{0}{1}/Download.aspx?ArtifactID={2}&AppID={3}&LongTextFieldArtifactID={4}&AuthenticationToken={5}";

		private const string DownloadNativeFileUrlTemplate = "{0}{1}/Download.aspx?ArtifactID={2}&GUID={3}&AppID={4}&AuthenticationToken={5}";

		/// <summary>
		/// Read only for its download handler path when building URLs; the application id in URLs
		/// comes from the connection info instead.
		/// </summary>
		private readonly Workspace workspace;

		/// <summary>
		/// Size in bytes of the read buffer used when download progress is reported, copied from
		/// the configuration once at construction.
		/// </summary>
		private int httpChunkSize;

		public FileIoService(RelativityConnectionInfo connectionInfo, Workspace workspace, HttpClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log)
			: base(connectionInfo, configuration, userManagerService, log)
		{
			if (workspace == null)
			{
				throw new ArgumentNullException(nameof(workspace));
			}

			this.workspace = workspace;
			this.httpChunkSize = this.Configuration.HttpChunkSize;
		}

		/// <summary>
		///     Gets or sets the total number of times transfer services retry an operation before they throw an exception.
		/// </summary>
		int IFileIoService.MaxRetryAttempts
		{
			// Forwards to the inherited setting, which each method reads when it builds its
			// policy, so a change applies to calls started afterwards.
			get => this.MaxRetryAttempts;
			set => this.MaxRetryAttempts = value;
		}

		/// <summary>
		///     Gets or sets the number of seconds that a download request will wait for a response before timing out.
		/// </summary>
		double IFileIoService.TimeoutSeconds
		{
			// Applied per attempt as the HttpClient timeout in DownloadFileAsync.
			get => this.TimeoutSeconds;
			set => this.TimeoutSeconds = value;
		}

		public Task DownloadFileAsync(string targetFile, TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress)
		{
			if (string.IsNullOrEmpty(targetFile))
			{
				throw new ArgumentNullException(nameof(path));
			}

			var remotePathData = HttpTransferPathData.GetData(path);
			if (remotePathData == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			this.Initialize();

			// Any exception triggers a retry, waiting 2^attempt seconds: 2 s, then 4 s, then 8 s
			// for three attempts. After MaxRetryAttempts retries the last exception propagates.
			RetryPolicy policy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, timeSpan, context) =>
			{
				this.Log.LogError(exception, $"DownloadFile - retry span: {timeSpan}");
				this.CheckLogin(exception);
			});

			return policy.ExecuteAsync(
				async ct =>
				{
					// The URL built below carries the distributed token, so an empty token means
					// logging in before the request is made.
					if (string.IsNullOrEmpty(this.UserManagerService.DistributedToken))
					{
						// Attempt to login.
						this.UserManagerService.Login();
					}

					// A fresh handler and client are created per attempt and disposed with it, so
					// each retry starts a new connection with the shared cookie container.
					using (var handler = new HttpClientHandler())
					{
						using (var client = new HttpClient(handler))
						{
							// Built inside the attempt so that a token refreshed by a login after
							// a failed attempt is used on the retry.
							string downloadUrl = this.GetDownloadUrl(remotePathData);

							client.Timeout = TimeSpan.FromSeconds(this.TimeoutSeconds);
							handler.CookieContainer = this.Configuration.CookieContainer;
							handler.Credentials = this.ConnectionInfo.Credential.CreateCredentials();
							handler.UseCookies = true;
							// Only the explicit connection credentials are sent, not the identity
							// of the running process.
							handler.UseDefaultCredentials = false;

							// ResponseHeadersRead returns as soon as headers arrive, letting the
							// body stream to disk rather than buffering it in memory.
							using (HttpResponseMessage response = await client.GetAsync(downloadUrl, HttpCompletionOption.ResponseHeadersRead, token).ConfigureAwait(false))
							{
								response.EnsureSuccessStatusCode();

								long? contentLength = response.Content.Headers.ContentLength;
								// Zero stands in when the server sends no length; that case takes
								// the plain copy branch below, so the zero never reaches a
								// progress report.
								long totalRequestBytes = contentLength ?? 0;
								// File.Create truncates any existing file, so each retry attempt
								// rewrites the target from the start.
								using (var fileStream = File.Create(targetFile))
								{
									using (Stream downloadStream = await response.Content.ReadAsStreamAsync().ConfigureAwait(false))
									{
										// If null then there is no need to show the progress.
										if (progress == null || contentLength == null)
										{
											await downloadStream.CopyToAsync(fileStream).ConfigureAwait(false);
										}
										else
										{
											// Read the file in chunks and report the progress back to the caller.
											var buffer = new byte[this.httpChunkSize];
											long totalBytesRead = 0;
											int chunkNumber = 0;
											int bytesRead;
											// Chunk counts are computed from the declared content
											// length, so the reported chunk number can differ from
											// totalChunks if the server sends fewer or more bytes.
											int totalChunks = TransferHelper.CalculateTotalChunks(totalRequestBytes, buffer.Length);
											while ((bytesRead = await downloadStream.ReadAsync(buffer, 0, buffer.Length, token).ConfigureAwait(false)) != 0)
											{
												chunkNumber++;
												await fileStream.WriteAsync(buffer, 0, bytesRead, token).ConfigureAwait(false);

												totalBytesRead += bytesRead;

												// Report the progress back to the user.
												progress?.Report(new LargeFileProgressEventArgs(path, totalBytesRead, totalRequestBytes, chunkNumber, totalChunks));
											}
										}
									}
								}
							}
						}
					}
				}, token);
		}

		public Task<IoResponse> BeginFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
		{
			this.Initialize();

			// Same backoff as the download; this wraps only the first chunk of an upload, which
			// creates the remote file.
			RetryPolicy policy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
			{
				this.Log.LogError(exception, $"Begin Fill - retry span: {span}");
				this.CheckLogin(exception);
			});

			// Task.Factory.FromAsync turns the Begin/End pair into a task; the token given to
			// ExecuteAsync lets the policy stop between attempts once cancelled.
			return policy.ExecuteAsync(ct => Task.Factory.FromAsync(
				(callback, stateObject) => this.ServiceInstance.BeginBeginFill(workspaceId, data, targetPath, fileName, callback, stateObject), this.ServiceInstance.EndBeginFill, null), token);
		}

		public Task<IoResponse> FileFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
		{
			this.Initialize();

			// Wraps each upload chunk after the first, which appends data to the file created by
			// BeginFillAsync.
			RetryPolicy policy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
			{
				this.Log.LogError(exception, $"File Fill - retry span: {span}");
				this.CheckLogin(exception);
			});

			return policy.ExecuteAsync(ct => Task.Factory.FromAsync(
				(callback, stateObject) => this.ServiceInstance.BeginFileFill(workspaceId, targetPath, fileName, data, callback, stateObject), this.ServiceInstance.EndFileFill, null), token);
		}

		public Task<string[][]> GetDefaultRepositorySpaceReportAsync(int workspaceId, CancellationToken token)
		{
			if (workspaceId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			RetryPolicy policy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
			{
				this.Log.LogError(exception, $"Get default repository space report - retry span: {span}");
				this.CheckLogin(exception);
			});

			return policy.ExecuteAsync(
				ct =>
				{
					var task = Task.Factory.FromAsync(
						(callback, stateObject) => this.ServiceInstance.BeginGetDefaultRepositorySpaceReport(workspaceId, callback, stateObject),
						this.ServiceInstance.EndGetDefaultRepositorySpaceReport,
						null);
					// Waits on the calling thread until the remote call finishes or the token is
					// cancelled; a faulted call surfaces here as an AggregateException, which the
					// policy retries.
					task.Wait(token);
					return task;
				}, token);
		}

		public Task RemoveFillAsync(int workspaceId, string targetPath, string fileGuid, CancellationToken token)
		{
			if (workspaceId <= 0)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			if (string.IsNullOrEmpty(targetPath))
			{
				throw new ArgumentNullException(nameof(targetPath));
			}

			if (string.IsNullOrEmpty(fileGuid))
			{
				throw new ArgumentOutOfRangeException(nameof(fileGuid));
			}

			this.Initialize();

			RetryPolicy policy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
			{
				this.Log.LogError(exception, $"File Fill - retry span: {span}");
				this.CheckLogin(exception);
			});

			return policy.ExecuteAsync(
				ct =>
					{
						var task = Task.Factory.FromAsync(
							(callback, stateObject) => this.ServiceInstance.BeginRemoveFill(workspaceId, targetPath, fileGuid.ToString(), callback, stateObject),
							this.ServiceInstance.EndRemoveFill, null);

						// Blocks the same way as the space report, so failures raise inside the
						// policy and are retried.
						task.Wait(token);
						return task;
					}, token);
		}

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

			this.Initialize();

			RetryPolicy policy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
			{
				this.Log.LogError(exception, $"Remove temp file - retry span: {span}");
				this.CheckLogin(exception);
			});

			return policy.ExecuteAsync(
				ct =>
					{
						var task = Task.Factory.FromAsync(
							(callback, stateObject) => this.ServiceInstance.BeginRemoveTempFile(workspaceId, fileGuid, callback, stateObject),
							this.ServiceInstance.EndRemoveTempFile, null);

						// Blocks until the remote removal completes, so failures raise inside the
						// policy and are retried.
						task.Wait(token);
						return task;
					}, token);
		}

		private string GetDownloadUrl(HttpTransferPathData remotePathData)
		{
			Uri urlHost = this.ConnectionInfo.Host;
			// Falls back to the default handler path when the workspace gives none.
			string distributedHandler = this.workspace.DownloadHandlerUrl ?? "relativity.distributed";

			// Each export type picks its own template; for NativeFile the artifact id, remote
			// GUID, connection workspace id and token fill placeholders two to five after host and
			// handler.
			switch (remotePathData.ExportType)
			{
				case ExportType.FileFieldArtifact:
					return string.Format(CultureInfo.InvariantCulture, DownloadFileFileArtifactUrlTemplate, urlHost, distributedHandler, remotePathData.ArtifactId, remotePathData.FileId, this.ConnectionInfo.WorkspaceId, remotePathData.FileFieldArtifactId, this.UserManagerService.DistributedToken);
				case ExportType.FullText:
					return string.Format(CultureInfo.InvariantCulture, DownloadFullTextUrlTemplate, urlHost, distributedHandler, remotePathData.ArtifactId, this.ConnectionInfo.WorkspaceId, this.UserManagerService.DistributedToken);
				case ExportType.LongTextFieldArtifact:
					return string.Format(CultureInfo.InvariantCulture, DownloadLongTextFieldArtifactUrlTemplate, urlHost, distributedHandler, remotePathData.ArtifactId, this.ConnectionInfo.WorkspaceId, remotePathData.LongTextFieldArtifactId, this.UserManagerService.DistributedToken);
				case ExportType.NativeFile:
					return string.Format(CultureInfo.InvariantCulture, DownloadNativeFileUrlTemplate, urlHost, distributedHandler, remotePathData.ArtifactId, remotePathData.RemoteGuid, this.ConnectionInfo.WorkspaceId, this.UserManagerService.DistributedToken);
				default:
					// An unrecognised export type yields an empty URL rather than throwing.
					return string.Empty;
			}
		}
	}
}
