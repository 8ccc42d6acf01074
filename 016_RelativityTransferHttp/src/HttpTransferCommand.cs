/*
 * Runs a single transfer path through an HTTP file transfer service, as an upload or a download
 * depending on the request direction. It blocks on the async service call and adds the outcome to
 * the shared job statistics before publishing them. OnPreExecute logs in once before any path
 * runs, and a login failure is published as an issue rather than thrown. When OnExecute catches an
 * exception, the exception is sorted into IssueAttributes flags and published as issues. Depending
 * on those flags, the path then ends with a result status or with a TransferException.
 */
namespace Relativity.Transfer.Http
{
    using System;
    using System.IO;
    using System.Net;
    using System.Net.Http;
    using System.Threading;
    using System.Threading.Tasks;

    using Relativity.Transfer.Http.Issues;
    using Relativity.Transfer.Http.Paths;
    using Relativity.Transfer.Http.Resources;
    using Relativity.Transfer.Paths;

    /// <summary>
    /// Represents a transfer command to process an instance of <see cref="HttpTransferRequest"/>.
    /// </summary>
    internal sealed class HttpTransferCommand : TransferPathCommandBase
    {
        /// <summary>
        /// Used only as the leading argument of the authentication log messages in OnPreExecute.
        /// </summary>
        private const string LogPrefix = "HTTP Transfer Command";
        private readonly HttpClientConfiguration configuration;
        private readonly IFileTransferService fileTransferService;
        private readonly HttpTransferIssueBuilderFactory issueBuilderFactory;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="HttpTransferCommand"/> class.
        /// </summary>
        /// <param name="log">
        /// Logging facility to obtain session information for file transfer logging.
        /// </param>
        /// <param name="request">
        /// The instance of <see cref="ITransferRequest"/> containing configuration data for the current transfer session.
        /// </param>
        /// <param name="jobService">
        /// Facility for managing batches of transfer paths.
        /// </param>
        /// <param name="fileSystemService">
        /// The instance of <see cref="IFileSystemService"/> responsible for file system access and modification.
        /// </param>
        /// <param name="configuration">
        /// The Http transfer configuration settings.
        /// </param>
        /// <param name="fileTransferService">
        /// The instance of <see cref="IFileTransferService"/> responsible for authenticating and invoking API data transfer integration points.
        /// </param>
        public HttpTransferCommand(ITransferLog log, ITransferRequest request, ITransferJobService jobService, IFileSystemService fileSystemService, HttpClientConfiguration configuration, IFileTransferService fileTransferService)
            : base(log, request, jobService, fileSystemService, configuration)
        {
            // These checks run only after the base constructor has already been handed
            // configuration and the other arguments.
            if (fileTransferService == null)
            {
                throw new ArgumentNullException(nameof(fileTransferService));
            }

            if (configuration == null)
            {
                throw new ArgumentNullException(nameof(configuration));
            }

            this.fileTransferService = fileTransferService;
            this.configuration = configuration;
            // Built from the same configuration as the rest of the class, so every published issue
            // reflects these settings.
            this.issueBuilderFactory = new HttpTransferIssueBuilderFactory(this.configuration);
        }

        /// <inheritdoc />
        protected override TransferPathResult OnExecute(TransferPath path, CancellationToken token)
        {
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            // The result starts as Failed with a start time. A catch block that returns it without
            // changing Status reports a failure, because this result is only replaced when the
            // service task completes.
            TransferPathResult result = new TransferPathResult
                {
                    Path = path,
                    Status = TransferPathStatus.Failed,
                    StartTime = DateTime.Now
                };

            try
            {
                // An early cancel returns Canceled before any service call, and the job statistics
                // stay untouched.
                if (token.IsCancellationRequested)
                {
                    result.Status = TransferPathStatus.Canceled;
                    result.EndTime = DateTime.Now;
                    return result;
                }

                // A progress reporter exists only when a large-file progress provider is set, and
                // the service receives null otherwise.
                var progress = this.LargeFileProgressProvider != null ? new LargeFileProgress(this.OnLargeFileProgress, this.LargeFileProgressRateSeconds) : null;

                switch (this.Request.Direction)
                {
                    case TransferDirection.Upload:
                        Task<TransferPathResult> uploadTask = this.fileTransferService.UploadAsync(path, token, progress);
                        // Wait(token) throws OperationCanceledException if the token is canceled
                        // while waiting. If the task faults, it throws an AggregateException that
                        // wraps the task's exceptions. After a successful Wait, GetResult returns
                        // the value directly.
                        uploadTask.Wait(token);
                        result = uploadTask.GetAwaiter().GetResult();
                        break;
                    case TransferDirection.Download:
                        Task<TransferPathResult> downloadTask = this.fileTransferService.DownloadAsync(path, token, progress);
                        downloadTask.Wait(token);
                        result = downloadTask.GetAwaiter().GetResult();
                        break;
                }

                // Skipped paths count as transferred files alongside successful ones.
                if (result.Status == TransferPathStatus.Successful || result.Status == TransferPathStatus.Skipped)
                {
                    this.JobService.Statistics.TotalTransferredFiles++;
                }

                // Bytes are added for every result that gets this far, whatever its status.
                this.JobService.Statistics.TotalTransferredBytes += result.BytesTransferred;

                this.PublishTransferStatistics(false);

                // A cancel that arrives after the call finished still marks the path Canceled,
                // although its statistics were already counted above.
                if (token.IsCancellationRequested)
                {
                    result.Status = TransferPathStatus.Canceled;
                    result.EndTime = DateTime.Now;
                }

                return result;
            }
            catch (ArgumentException argEx)
            {
                // Exceptions that reach this handler and the IO and unauthorized ones below were
                // not wrapped by Wait. Wrapped failures go to the AggregateException handler.
                this.Log.LogError(argEx, "The transfer path contains one or more invalid data.");
                IssueAttributes attribute = IssueAttributes.InvalidPath | IssueAttributes.File | IssueAttributes.Error;
                this.PublishTransferIssue(path, attribute, argEx);
                throw new TransferException(argEx.Message, argEx, true);
            }
            catch (UnauthorizedAccessException argEx)
            {
                // The base helper decides the returned result and is given the configured maximum
                // retry count.
                return this.HandleUnauthorizedAccessException(path, argEx, result, this.configuration.MaxJobRetryAttempts);
            }
            catch (IOException ioex)
            {
                this.Log.LogError(ioex, "An error occurred in File IO when {0} of path '{1}' with target name '{2}' to destination '{3}'", this.Request.Direction.ToString(), path.SourcePath, path.TargetFileName ?? string.Empty, path.TargetPath, LogRedaction.OnPositions(1, 2, 3));
                // Whether the issue is a warning or an error comes from GetWarningErrorAttribute.
                IssueAttributes issueAttribute = IssueAttributes.StorageReadWrite | IssueAttributes.Io
                                                    | IssueAttributes.File | this.GetWarningErrorAttribute();
                this.PublishTransferIssue(path, issueAttribute, ioex);
                throw new TransferException(ioex.Message, ioex, false);
            }
            catch (OperationCanceledException)
            {
                // The result keeps whatever HandleCancel sets on it and is returned instead of
                // thrown.
                this.HandleCancel(result);
                return result;
            }
            catch (AggregateException aggregateException)
            {
                // Publishes one issue per inner exception and returns the union of their flags,
                // always including File because path is not null here.
                IssueAttributes attribute = this.HandleAggregateException(aggregateException, path);

                if (attribute.HasFlag(IssueAttributes.Error))
                {
                    this.Log.LogError(aggregateException, "Error occurred during {0} of path '{1}' with target name '{2}' to destination '{3}'.", this.Request.Direction.ToString(), path.SourcePath, path.TargetFileName ?? string.Empty, path.TargetPath, LogRedaction.OnPositions(1, 2, 3));
                }
                else if (attribute.HasFlag(IssueAttributes.Warning))
                {
                    this.Log.LogWarning(aggregateException, "Error occurred during {0} of path '{1}' with target name '{2}' to destination '{3}' but is configured to bypass this specific error.", this.Request.Direction.ToString(), path.SourcePath, path.TargetFileName ?? string.Empty, path.TargetPath, LogRedaction.OnPositions(1, 2, 3));
                }

                // This test comes first, so one inner FileNotFoundException makes the whole path
                // FileNotFound, even when another inner exception carries Error.
                if (attribute.HasFlag(IssueAttributes.FileNotFound))
                {
                    result.Status = TransferPathStatus.FileNotFound;
                    result.EndTime = DateTime.Now;
                    return result;
                }

                // When permission-error retry is enabled, an UnauthorizedAccessException inside
                // the aggregate ends as Failed without being resolved to a status.
                if (this.FilePermissionErrorsRetry && attribute.HasFlag(IssueAttributes.ReadWritePermissions))
                {
                    result.Status = TransferPathStatus.Failed;
                    result.EndTime = DateTime.Now;
                    return result;
                }

                HttpPathStatusResolver statusResolver = new HttpPathStatusResolver(new PathStatusResolver(this.configuration));
                foreach (Exception ex in aggregateException.Flatten().InnerExceptions)
                {
                    TransferPathStatus pathStatus = statusResolver.Resolve(ex);

                    // A Fatal status stops the path with a TransferException whose message comes
                    // from HttpErrorCodes.
                    if (pathStatus == TransferPathStatus.Fatal)
                    {
                        throw new TransferException(HttpErrorCodes.GetErrorMessage(ex), ex, true);
                    }

                    result.Status = pathStatus;
                    result.EndTime = DateTime.Now;
                    return result;
                }

                throw new TransferException(aggregateException.Message, aggregateException, false);
            }
            catch (Exception ex)
            {
                // This is the catch-all for everything not matched above. The issue is warning or
                // error by configuration and is always tagged File.
                this.Log.LogError(ex, "Error occurred during {0} of path '{1}' with target name '{2}' to destination '{3}'", this.Request.Direction.ToString(), path.SourcePath, path.TargetFileName ?? string.Empty, path.TargetPath, LogRedaction.OnPositions(1, 2, 3));
                IssueAttributes issueAttribute = this.GetWarningErrorAttribute() | IssueAttributes.File;
                this.PublishTransferIssue(path, issueAttribute, ex);
                throw new TransferException(ex.Message, ex, false);
            }
        }

        /// <inheritdoc />
        protected override void OnPreExecute(CancellationToken token)
        {
            // A canceled token skips authentication entirely.
            if (token.IsCancellationRequested)
            {
                return;
            }

            try
            {
                this.Log.LogInformation("{0} - Attempting to authenticate with Relativity.", LogPrefix);
                // Login is synchronous here. Any failure is logged and published but never
                // rethrown, so path execution continues afterwards.
                this.fileTransferService.Login();
                this.Log.LogInformation("{0} - Successfully authenticated with Relativity.", LogPrefix);
            }
            catch (AggregateException aggregateException)
            {
                this.Log.LogError(aggregateException, HttpStrings.AuthenticationError);
                // A null path makes the issues job-level, and the returned flags are ignored.
                this.HandleAggregateException(aggregateException, null);
            }
            catch (Exception ex)
            {
                this.Log.LogError(ex, HttpStrings.AuthenticationError);
                // A non-aggregate login failure is always published as a Warning with the
                // Authentication flag.
                this.PublishTransferIssue(null, IssueAttributes.Warning | IssueAttributes.Authentication, ex);
            }
        }

        /// <summary>
        /// Classifies each flattened inner exception, publishes each one's own flags as a separate
        /// issue, and returns the combined flags. For example, an HttpRequestException mentioning
        /// 409 plus a FileNotFoundException yields Io, File and FileNotFound together.
        /// </summary>
        private IssueAttributes HandleAggregateException(AggregateException aggregateException, TransferPath path)
        {
            if (aggregateException == null)
            {
                throw new ArgumentNullException(nameof(aggregateException));
            }

            // File when a path is given and Job otherwise, matching
            // GetIssueAttributesFromException.
            IssueAttributes attribute = path != null ? IssueAttributes.File : IssueAttributes.Job;
            foreach (Exception exception in aggregateException.Flatten().InnerExceptions)
            {
                IssueAttributes exceptionAttribute = this.GetIssueAttributesFromException(path, exception);
                attribute = attribute | exceptionAttribute;
                this.PublishTransferIssue(path, exceptionAttribute, exception);
            }

            return attribute;
        }

        private IssueAttributes GetIssueAttributesFromException(TransferPath path, Exception exception)
        {
            IssueAttributes attribute = path != null ? IssueAttributes.File : IssueAttributes.Job;

            // The type tests are exact matches, so subclasses fall through to the final else. For
            // example, an ArgumentNullException receives only File plus the warning or error flag,
            // never InvalidPath.
            if (exception.GetType() == typeof(UnauthorizedAccessException))
            {
                // This is an Error unless permission-error retry is enabled, in which case
                // GetWarningErrorAttribute decides.
                attribute = attribute | IssueAttributes.ReadWritePermissions | IssueAttributes.File
                            | (this.FilePermissionErrorsRetry ? this.GetWarningErrorAttribute() : IssueAttributes.Error);
            }
            else if (exception.GetType() == typeof(ArgumentException))
            {
                attribute = attribute | IssueAttributes.InvalidPath | IssueAttributes.File | IssueAttributes.Error;
            }
            else if (exception.GetType() == typeof(System.IO.FileNotFoundException))
            {
                // When FileNotFoundErrorsDisabled is set, a missing file is downgraded to a
                // Warning.
                attribute = attribute | IssueAttributes.Io | IssueAttributes.FileNotFound | IssueAttributes.File
                            | (this.FileNotFoundErrorsDisabled ? IssueAttributes.Warning : this.GetWarningErrorAttribute());
            }
            else if (exception.GetType() == typeof(System.IO.DirectoryNotFoundException))
            {
                attribute = attribute | IssueAttributes.Io | IssueAttributes.File | IssueAttributes.DirectoryNotFound | this.GetWarningErrorAttribute();
            }
            else if (exception.GetType() == typeof(HttpRequestException))
            {
                // HTTP failures always get Io and File. A message containing the conflict code is
                // then handled as a missing file, and any other message gets the warning or error
                // flag.
                attribute = attribute | this.OnGeneralServiceCommunicationException(attribute);

                if (ContainsConflictCode(exception))
                {
                    attribute = attribute | this.OnFileNotFoundServiceCommunicationException(attribute);
                }
                else
                {
                    attribute = attribute | this.GetWarningErrorAttribute();
                }
            }
            else if (exception.GetType() == typeof(Relativity.Services.Exceptions.ServiceException))
            {
                // Service exceptions are treated as general communication failures with a warning
                // or error flag.
                attribute = attribute | this.OnGeneralServiceCommunicationException(attribute);
                attribute = attribute | this.GetWarningErrorAttribute();
            }
            else if (exception.GetType() == typeof(Relativity.Services.Exceptions.ConflictException))
            {
                // A typed conflict is treated as a missing remote file, the same as an HTTP 409
                // message.
                attribute = attribute | this.OnGeneralServiceCommunicationException(attribute);
                attribute = attribute | this.OnFileNotFoundServiceCommunicationException(attribute);
            }
            else if (exception.GetType() == typeof(OverflowException))
            {
                // Overflow is always an Error, with no configuration override.
                attribute = attribute | IssueAttributes.Error;
            }
            else
            {
                attribute = attribute | this.GetWarningErrorAttribute();
            }

            return attribute;
        }

        /// <summary>
        /// Adds FileNotFound plus a severity. The severity is Warning when not-found errors are
        /// disabled, and otherwise comes from GetWarningErrorAttribute.
        /// </summary>
        private IssueAttributes OnFileNotFoundServiceCommunicationException(IssueAttributes attribute)
        {
            attribute = attribute | IssueAttributes.FileNotFound | (this.FileNotFoundErrorsDisabled ? IssueAttributes.Warning : this.GetWarningErrorAttribute());

            return attribute;
        }

        /// <summary>
        /// Adds Io and File to whatever flags are passed in.
        /// </summary>
        private IssueAttributes OnGeneralServiceCommunicationException(IssueAttributes attribute)
        {
            attribute = attribute | IssueAttributes.Io | IssueAttributes.File;

            return attribute;
        }

        private void PublishTransferIssue(TransferPath path, IssueAttributes attribute, Exception exception)
        {
            // Each issue records the configured maximum retries and the job's current retry
            // attempt, so the same failure on a later retry is reported with a higher attempt
            // number.
            ITransferIssue issue = this.issueBuilderFactory.Create()
                .CreateFromException(path, exception)
                .WithAttributes(attribute)
                .WithMaxRetryAttempts(this.configuration.MaxJobRetryAttempts)
                .WithRetryAttempt(this.JobService.Statistics.RetryAttempt)
                .Build();
            // Hands the built issue to the base class's issue registration.
            this.RegisterIssue(issue);
        }

        private static bool ContainsConflictCode(Exception exception)
        {
            // Builds the string "409" from HttpStatusCode.Conflict. The check is a plain substring
            // test on the message text, so those digits anywhere in the message count as a match.
            string errorStringCode = ((int)HttpStatusCode.Conflict).ToString();
            return exception.Message.Contains(errorStringCode);
        }
    }
}
