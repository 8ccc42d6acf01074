/*
 * Performs file work against a server web API for one workspace: streaming a file download to disk
 * with optional chunk progress, plus starting and removing fills, removing temporary files and
 * fetching a repository space report through the service's Begin/End pairs. Each public operation
 * validates its arguments synchronously, calls Initialize, then runs its work inside a Polly
 * policy that retries any exception after exponentially growing delays, logging each failure and
 * passing it to CheckLogin first. Downloads log in when no distributed token is held, because
 * GetDownloadUrl places that token in the query string.
 */
using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.Transfer.Http.WebApi;
using Relativity.Transfer.WebApi;

namespace Relativity.Transfer.Http.WebApi
{
    [Obsolete("WebAPI support will be removed in upcoming releases. In order to communicate with Relativity use Kepler Services. For more information, see KeplerServiceBase class.")]
    internal sealed class FileIoWebApiService : WebApiService, IFileIoService
    {
        /// <summary>
        /// Required, and its DownloadHandlerUrl supplies the handler path segment of every download
        /// URL.
        /// </summary>
        private readonly Workspace workspace;
        /// <summary>
        /// Copied once from the configuration at construction, so later changes to
        /// Configuration.HttpChunkSize do not reach this instance; it sizes the buffer for
        /// downloads that report progress.
        /// </summary>
        private int httpChunkSize;

        public FileIoWebApiService(RelativityConnectionInfo connectionInfo, Workspace workspace, HttpClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log)
            : base(connectionInfo, configuration, userManagerService, log)
        {
            if (workspace == null)
            {
                throw new ArgumentNullException("workspace");
            }

            this.workspace = workspace;
            this.httpChunkSize = this.Configuration.HttpChunkSize;
        }

        /// <summary>
        /// Each template writes the host directly before the handler path with no separator, so the
        /// host's string form must end in a slash for the URL to be well formed.
        /// </summary>
        private const string DownloadFileFileArtifactUrlTemplate = "{0}{1}/Download.aspx?ObjectArtifactID={2}&FileID={3}&AppID={4}&FileFieldArtifactID={5}&AuthenticationToken={6}";

        private const string DownloadFullTextUrlTemplate = "{0}{1}/Download.aspx?ArtifactID={2}&AppID={3}&ExtractedText=True&AuthenticationToken={4}";

        private const string DownloadLongTextFieldArtifactUrlTemplate = "{0}{1}/Download.aspx?ArtifactID={2}&AppID={3}&LongTextFieldArtifactID={4}&AuthenticationToken={5}";

        private const string DownloadNativeFileUrlTemplate = "{0}{1}/Download.aspx?ArtifactID={2}&GUID={3}&AppID={4}&AuthenticationToken={5}";

        /// <summary>
        /// The argument checks throw at call time, not through the returned task; a path whose HTTP
        /// data is missing is reported as a null path.
        /// </summary>
        public Task DownloadFileAsync(string targetFile, TransferPath path, CancellationToken token, IProgress<LargeFileProgressEventArgs> progress)
        {
            if (string.IsNullOrEmpty(targetFile))
            {
                throw new ArgumentNullException("targetFile");
            }

            HttpTransferPathData remotePathData = HttpTransferPathData.GetData(path);
            if (remotePathData == null)
            {
                throw new ArgumentNullException("path");
            }

            this.Initialize();
            return
                Policy.Handle<Exception>()
                    .WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, timeSpan, context) =>
                    {
                        this.Log.LogError(exception, string.Format("DownloadFile - retry span: {0}", timeSpan));
                        // Runs after each failed attempt and before its delay, so CheckLogin sees
                        // every exception the policy retries.
                        this.CheckLogin(exception);
                    })
                    .ExecuteAsync(
                               async ct =>
                                   {
                                       // The URL built below carries this token, so a login must
                                       // happen first whenever none is held.
                                       if (string.IsNullOrEmpty(this.UserManagerService.DistributedToken))
                                       {
                                           this.UserManagerService.Login();
                                       }

                                       // A new handler and client are made per attempt; their
                                       // settings are assigned before the first request because
                                       // HttpClientHandler rejects property changes once it has
                                       // sent one.
                                       using (HttpClientHandler handler = new HttpClientHandler())
                                       using (HttpClient client = new HttpClient(handler))
                                       {
                                           string downloadUrl = this.GetDownloadUrl(remotePathData);
                                           client.Timeout = TimeSpan.FromSeconds(this.TimeoutSeconds);
                                           handler.CookieContainer = this.Configuration.CookieContainer;
                                           handler.Credentials = this.ConnectionInfo.Credential.CreateCredentials();
                                           handler.UseCookies = true;
                                           handler.UseDefaultCredentials = false;

                                           // ResponseHeadersRead returns as soon as the headers
                                           // arrive, so the body is streamed to disk instead of
                                           // being buffered in memory.
                                           using (HttpResponseMessage response = await client.GetAsync(downloadUrl, HttpCompletionOption.ResponseHeadersRead, token).ConfigureAwait(false))
                                           {
                                               // A non-success status throws HttpRequestException,
                                               // which the policy retries like any other exception.
                                               response.EnsureSuccessStatusCode();

                                               long? contentLength = response.Content.Headers.ContentLength;
                                               // Zero when the server sends no length, but that
                                               // case always takes the plain copy branch below, so
                                               // the zero never reaches a progress report.
                                               long totalRequestBytes = contentLength ?? 0;
                                               // File.Create truncates an existing file, so an
                                               // attempt after a partial write starts again from an
                                               // empty file.
                                               using (FileStream fileStream = File.Create(targetFile))
                                               using (Stream downloadStream = await response.Content.ReadAsStreamAsync().ConfigureAwait(false))
                                               {
                                                   // Progress needs both a reporter and a known total
                                                   // length; without either the stream is copied with
                                                   // no reports.
                                                   if (progress == null || !contentLength.HasValue)
                                                   {
                                                       await downloadStream.CopyToAsync(fileStream).ConfigureAwait(false);
                                                   }
                                                   else
                                                   {
                                                       byte[] buffer = new byte[this.httpChunkSize];
                                                       long totalBytesRead = 0;
                                                       int bytesRead;
                                                       int chunkNumber = 0;
                                                       // Worked out from the expected length and the buffer
                                                       // size, while chunkNumber counts loop passes, one
                                                       // per read, and a read may return fewer bytes than
                                                       // the buffer holds.
                                                       int totalChunks = TransferHelper.CalculateTotalChunks(totalRequestBytes, buffer.Length);
                                                       // A read of zero bytes marks the end of the response
                                                       // stream.
                                                       while ((bytesRead = await downloadStream.ReadAsync(buffer, 0, buffer.Length, token).ConfigureAwait(false)) != 0)
                                                       {
                                                           await fileStream.WriteAsync(buffer, 0, bytesRead, token).ConfigureAwait(false);
                                                           totalBytesRead += bytesRead;
                                                           // Reports the running byte total against the header
                                                           // length after every write.
                                                           progress?.Report(new LargeFileProgressEventArgs(path, totalBytesRead, totalRequestBytes, ++chunkNumber, totalChunks));
                                                       }
                                                   }
                                               }
                                           }
                                       }
                                   }, token);
        }

        /// <summary>
        /// Wraps the service's BeginBeginFill/EndBeginFill pair as a task with no state object;
        /// nothing is validated here, and data comes before targetPath and fileName, unlike the
        /// call in FileFillAsync.
        /// </summary>
        public Task<IoResponse> BeginFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
        {
            this.Initialize();
            return Policy.Handle<Exception>()
                     .WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
                                            {
                                                this.Log.LogError(exception, string.Format("Begin Fill - retry span: {0}", span));
                                                this.CheckLogin(exception);
                                            })
                     .ExecuteAsync(
                               ct =>
                                   {
                                       return Task<IoResponse>.Factory.FromAsync(
                                           (callback, stateObject) => this.ServiceInstance.BeginBeginFill(workspaceId, data, targetPath, fileName, callback, stateObject),
                                           this.ServiceInstance.EndBeginFill,
                                           null);
                                   },
                               token);
        }

        /// <summary>
        /// Same retry and wrapping as BeginFillAsync, but BeginFileFill takes data after targetPath
        /// and fileName, so the argument order differs between the two.
        /// </summary>
        public Task<IoResponse> FileFillAsync(int workspaceId, byte[] data, string targetPath, string fileName, CancellationToken token)
        {
            this.Initialize();
            return Policy.Handle<Exception>()
                     .WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
                                            {
                                                this.Log.LogError(exception, string.Format("File Fill - retry span: {0}", span));
                                                this.CheckLogin(exception);
                                            })
                     .ExecuteAsync(
                               ct =>
                                   {
                                       return Task<IoResponse>.Factory.FromAsync(
                                           (callback, stateObject) => this.ServiceInstance.BeginFileFill(workspaceId, targetPath, fileName, data, callback, stateObject),
                                           this.ServiceInstance.EndFileFill,
                                           null);
                                   },
                               token);
        }

        /// <summary>
        /// A workspace id of zero or below throws before any request or policy is made.
        /// </summary>
        public Task<string[][]> GetDefaultRepositorySpaceReportAsync(int workspaceId, CancellationToken token)
        {
            if (workspaceId <= 0)
            {
                throw new ArgumentOutOfRangeException("workspaceId");
            }

            this.Initialize();
            return Policy.Handle<Exception>()
                     .WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
                                            {
                                                this.Log.LogError(exception, string.Format("Get default repository space report - retry span: {0}", span));
                                                this.CheckLogin(exception);
                                            })
                     .ExecuteAsync(
                               ct =>
                                   {
                                       Task<string[][]> task = Task<string[][]>.Factory.FromAsync(
                                           (callback, stateObject) => this.ServiceInstance.BeginGetDefaultRepositorySpaceReport(workspaceId, callback, stateObject),
                                           this.ServiceInstance.EndGetDefaultRepositorySpaceReport,
                                           null);
                                       // Blocks inside the attempt until the service call ends; a
                                       // service failure is thrown as an AggregateException and a
                                       // cancelled token as OperationCanceledException, both
                                       // raised into the policy.
                                       task.Wait(token);
                                       return task;
                                   },
                               token);
        }

        /// <summary>
        /// Checks run in order, workspace id, then targetPath, then fileGuid, so the first bad
        /// argument decides which exception the caller sees.
        /// </summary>
        public Task RemoveFillAsync(int workspaceId, string targetPath, string fileGuid, CancellationToken token)
        {
            if (workspaceId <= 0)
            {
                throw new ArgumentOutOfRangeException("workspaceId");
            }

            if (string.IsNullOrEmpty(targetPath))
            {
                throw new ArgumentNullException("targetPath");
            }

            if (string.IsNullOrEmpty(fileGuid))
            {
                throw new ArgumentOutOfRangeException("fileGuid");
            }

            this.Initialize();
            return Policy.Handle<Exception>()
                     .WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
                                            {
                                                this.Log.LogError(exception, string.Format("File Fill - retry span: {0}", span));
                                                this.CheckLogin(exception);
                                            })
                     .ExecuteAsync(
                               ct =>
                                   {
                                       Task task = Task.Factory.FromAsync(
                                           (callback, stateObject) => this.ServiceInstance.BeginRemoveFill(workspaceId, targetPath, fileGuid.ToString(), callback, stateObject),
                                           this.ServiceInstance.EndRemoveFill,
                                           null);
                                       // As in the report method, waits synchronously so this
                                       // attempt finishes only after the removal call completes or
                                       // fails.
                                       task.Wait(token);
                                       return task;
                                   },
                               token);
        }

        /// <summary>
        /// Returns a task like the other operations; validation matches RemoveFillAsync without the
        /// path check, and the wait below blocks the attempt until the removal ends.
        /// </summary>
        public Task RemoveTempFile(int workspaceId, string fileGuid, CancellationToken token)
        {
            if (workspaceId <= 0)
            {
                throw new ArgumentOutOfRangeException("workspaceId");
            }

            if (string.IsNullOrEmpty(fileGuid))
            {
                throw new ArgumentOutOfRangeException("fileGuid");
            }

            this.Initialize();
            return Policy.Handle<Exception>()
                     .WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
                                            {
                                                this.Log.LogError(exception, string.Format("Remove temp file - retry span: {0}", span));
                                                this.CheckLogin(exception);
                                            })
                     .ExecuteAsync(
                               ct =>
                                   {
                                       Task task = Task.Factory.FromAsync((callback, stateObject) => this.ServiceInstance.BeginRemoveTempFile(workspaceId, fileGuid, callback, stateObject), this.ServiceInstance.EndRemoveTempFile, null);
                                       task.Wait(token);
                                       return task;
                                   },
                               token);
        }

        /// <summary>
        /// Chooses a template by export type and fills it with the path's ids, the connection's
        /// workspace id and the current distributed token; an export type with no case yields an
        /// empty string.
        /// </summary>
        private string GetDownloadUrl(HttpTransferPathData remotePathData)
        {
            Uri host = this.ConnectionInfo.Host;
            // Falls back to a fixed handler path when the workspace gives none.
            string downloadHandlerUrl = this.workspace.DownloadHandlerUrl ?? "relativity.distributed";

            switch (remotePathData.ExportType)
            {
                case ExportType.FileFieldArtifact:
                    // With host text H/, handler dl, artifact 10, file 20, workspace 30 and field
                    // 40 this gives
                    // H/dl/Download.aspx?ObjectArtifactID=10&FileID=20&AppID=30&FileFieldArtifactID=40&AuthenticationToken=
                    // followed by the token; InvariantCulture keeps the numbers formatted the same
                    // under any thread culture.
                    return string.Format(CultureInfo.InvariantCulture, DownloadFileFileArtifactUrlTemplate, host, downloadHandlerUrl, remotePathData.ArtifactId, remotePathData.FileId, this.ConnectionInfo.WorkspaceId, remotePathData.FileFieldArtifactId, this.UserManagerService.DistributedToken);

                case ExportType.FullText:
                    return string.Format(CultureInfo.InvariantCulture, DownloadFullTextUrlTemplate, host, downloadHandlerUrl, remotePathData.ArtifactId, this.ConnectionInfo.WorkspaceId, this.UserManagerService.DistributedToken);

                case ExportType.LongTextFieldArtifact:
                    return string.Format(CultureInfo.InvariantCulture, DownloadLongTextFieldArtifactUrlTemplate, host, downloadHandlerUrl, remotePathData.ArtifactId, this.ConnectionInfo.WorkspaceId, remotePathData.LongTextFieldArtifactId, this.UserManagerService.DistributedToken);

                case ExportType.NativeFile:
                    return string.Format(CultureInfo.InvariantCulture, DownloadNativeFileUrlTemplate, host, downloadHandlerUrl, remotePathData.ArtifactId, remotePathData.RemoteGuid, this.ConnectionInfo.WorkspaceId, this.UserManagerService.DistributedToken);
            }

            return string.Empty;
        }

        /// <summary>
        /// Explicit interface member forwarding to the base class property; each operation reads
        /// MaxRetryAttempts when it builds its policy, so a new value applies only to calls made
        /// afterwards.
        /// </summary>
        int IFileIoService.MaxRetryAttempts
        {
            get
            {
                return this.MaxRetryAttempts;
            }

            set
            {
                this.MaxRetryAttempts = value;
            }
        }
    }
}
