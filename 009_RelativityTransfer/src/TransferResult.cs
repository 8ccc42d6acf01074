namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	using Resources;
	using Job;

    /// <summary>
    ///     The transfer results.
    /// </summary>
    public sealed class TransferResult : ITransferResult
    {
        /// <summary>
        ///     The synchronization root.
        /// </summary>
        private static readonly object SyncRoot = new object();

        /// <summary>
        ///     The client configuration.
        /// </summary>
        private ClientConfiguration clientConfiguration;

        /// <summary>
        ///     The end time.
        /// </summary>
        private DateTime? endTime;

        /// <summary>
        ///     The issue index.
        /// </summary>
        private int issueIndex;

        /// <summary>
        ///     The minimum date rate in Mbps.
        /// </summary>
        private int minDataRateMbps;
        /// <summary>
        ///     The request that is associated with the result.
        /// </summary>
        private ITransferRequest request;

        /// <summary>
        ///     The retry count.
        /// </summary>
        private int retryCount;

        /// <summary>
        ///     The start date time.
        /// </summary>
        private DateTime? startTime;

        /// <summary>
        ///     The status.
        /// </summary>
        private TransferStatus status;

        /// <summary>
        ///     The target date rate in Mbps.
        /// </summary>
        private int targetDataRateMbps;

        /// <summary>
        ///     The total failed files.
        /// </summary>
        private long totalFailedFiles;

        /// <summary>
        ///     The total fatal errors that happened.
        /// </summary>
        private long totalFatalErrors;

        /// <summary>
        ///     The total files not found.
        /// </summary>
        private long totalFilesNotFound;

        /// <summary>
        ///     The total file permissions errors.
        /// </summary>
        private long totalFilePermissionErrors;

        /// <summary>
        ///     The total bad path errors.
        /// </summary>
        private long totalBadPathErrors;

        /// <summary>
        ///     The registered issues.
        /// </summary>
        private readonly List<ITransferIssue> registeredTransferIssues = new List<ITransferIssue>();

        /// <summary>
        ///     The total skipped files that were not transferred.
        /// </summary>
        private long totalSkippedFiles;

        /// <summary>
        ///     The total amount of bytes that were transferred.
        /// </summary>
        private long totalTransferredBytes;

        /// <summary>
        ///     The total files that were transferred.
        /// </summary>
        private long totalTransferredFiles;

        /// <summary>
        ///     The exposed statistics list; only allow to add and never to remove, hence we don't make a copy like for issues.
        ///     ref: <see cref="registeredTransferIssues" />
        /// </summary>
        private readonly List<ITransferStatistics> registeredStatistics = new List<ITransferStatistics>();

        /// <summary>
        ///    The total number of requested  files per transfer attempt, Retries are also considered as a transfer attempt.
        /// </summary>
        private List<long> totalRequestedFilesPerAttempt = new List<long>();

        /// <summary>
        ///    The total number of bytes per transfer attempt, Retries are also considered as a transfer attempt.
        /// </summary>
        private List<long> totalRequestedBytesPerAttempt = new List<long>();
        /// <summary>
        ///     Initializes a new instance of the <see cref="TransferResult" /> class.
        /// </summary>
        public TransferResult()
        {
            // Every property is set through its locked setter, so the constructor takes the same
            // static lock once per property. The issue index starts at zero so the first
            // registered issue gets index 1.
            this.Configuration = null;
            this.EndTime = null;
            this.MinDataRateMbps = 0;
            this.Request = null;
            this.RetryCount = 0;
            this.StartTime = null;
            this.Status = TransferStatus.NotStarted;
            this.TargetDataRateMbps = 0;
            this.TotalFailedFiles = 0;
            this.TotalFatalErrors = 0;
            this.TotalFilesNotFound = 0;
            this.TotalFilePermissionErrors = 0;
            this.TotalBadPathErrors = 0;
            this.TotalSkippedFiles = 0;
            this.TotalTransferredBytes = 0;
            this.TotalTransferredFiles = 0;
            this.issueIndex = 0;
        }

        #region ITransferResult

        /// <summary>
        ///     Gets or sets the client configuration that was used during the transfer.
        /// </summary>
        public ClientConfiguration Configuration
        {
            get
            {
                // SyncRoot is static, so every TransferResult in the process shares this one lock.
                // Contention grows with the number of results being updated at the same time, not
                // just calls on one instance.
                lock (SyncRoot)
                {
                    return this.clientConfiguration;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.clientConfiguration = value;
                }
            }
        }

        /// <summary>
        ///     Gets the elapsed time of the transfer.
        ///     Returns 0 if the start and end time are not set.
        /// </summary>
        public TimeSpan Elapsed
        {
            get
            {
                // If either time is missing the result is zero rather than null, so callers cannot
                // tell an unfinished job from one that took no time.
                return (this.EndTime.HasValue && this.StartTime.HasValue) ? this.EndTime.Value - this.StartTime.Value : TimeSpan.FromSeconds(0.0);
            }
        }

        /// <summary>
        ///     Gets or sets the transfer job end date and time.
        /// </summary>
        public DateTime? EndTime
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.endTime;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.endTime = value;
                }
            }
        }

        /// <summary>
        ///     Gets the registered issues.
        /// </summary>
        public IReadOnlyList<ITransferIssue> Issues
        {
            get
            {
                lock (SyncRoot)
                {
                    // A snapshot copy is returned under the lock, so callers can enumerate it
                    // while other threads keep registering issues.
                    return new List<ITransferIssue>(this.registeredTransferIssues);
                }
            }
        }

        /// <summary>
        ///     Gets the last recorded minimal data rate.
        /// </summary>
        /// <returns>
        ///     The last recorded minimum data rate in megabits per second; if no data available, then 0.
        /// </returns>
        public int MinDataRateMbps
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.minDataRateMbps;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.minDataRateMbps = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the request.
        /// </summary>
        public ITransferRequest Request
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.request;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.request = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the number of retries.
        /// </summary>
        public int RetryCount
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.retryCount;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.retryCount = value;
                }
            }
        }

        /// <summary>
        ///     Gets the statistics.
        /// </summary>
        public IReadOnlyList<ITransferStatistics> Statistics
        {
            get
            {
                // This returns the live list with no lock or copy. Adding stays safe only because
                // RegisterStatistics appends under the lock and never removes, though a reader can
                // still enumerate while another thread appends.
                return this.registeredStatistics;
            }
        }

        /// <summary>
        ///     Gets or sets the transfer request status.
        /// </summary>
        public TransferStatus Status
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.status;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.status = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the transfer job start date and time.
        /// </summary>
        public DateTime? StartTime
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.startTime;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.startTime = value;
                }
            }
        }

        /// <summary>
        ///     Gets the last recorded target data rate.
        /// </summary>
        /// <returns>
        ///     The last recorded target data rate in megabits per second; if no data available, then 0.
        /// </returns>
        public int TargetDataRateMbps
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.targetDataRateMbps;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.targetDataRateMbps = value;
                }
            }
        }

        /// <summary>
        /// Gets the number of attempts that were made to transfer the files.
        /// This will be 1 Jobs plus the number of retries that were done to transfer the files that failed.
        /// If it has a 0 value, it means that the job failed before the file transfer could start.
        /// </summary>
        public int Attempts => this.TotalRequestedBytesPerAttempt.Count;

        /// <summary>
        ///     Gets or sets the total number of requested files transfer attempt during the file transfer job.
        /// </summary>
        public List<long> TotalRequestedFilesPerAttempt
        {
            get
            {
                lock (SyncRoot)
                {
                    // The lock guards only the reference swap; the returned list itself is shared
                    // and mutable, so adding to it is not covered by SyncRoot.
                    return this.totalRequestedFilesPerAttempt;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalRequestedFilesPerAttempt = value;
                }
            }
        }

        /// <summary>
        ///    Gets or sets the total number of bytes to be transferred per transfer attempt, Retries are also considered as a transfer attempt.
        /// </summary>
        public List<long> TotalRequestedBytesPerAttempt
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalRequestedBytesPerAttempt;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalRequestedBytesPerAttempt = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total failed files.
        /// </summary>
        public long TotalFailedFiles
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalFailedFiles;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalFailedFiles = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total fatal errors that happened during the file transfer job.
        /// </summary>
        public long TotalFatalErrors
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalFatalErrors;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalFatalErrors = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total files not found.
        /// </summary>
        public long TotalFilesNotFound
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalFilesNotFound;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalFilesNotFound = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total file permissions errors.
        /// </summary>
        public long TotalFilePermissionErrors
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalFilePermissionErrors;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalFilePermissionErrors = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total bad path errors.
        /// </summary>
        public long TotalBadPathErrors
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalBadPathErrors;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalBadPathErrors = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total skipped files.
        /// </summary>
        public long TotalSkippedFiles
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalSkippedFiles;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalSkippedFiles = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total transferred bytes.
        /// </summary>
        public long TotalTransferredBytes
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalTransferredBytes;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalTransferredBytes = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total transferred files.
        /// </summary>
        public long TotalTransferredFiles
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalTransferredFiles;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalTransferredFiles = value;
                }
            }
        }

        /// <summary>
        ///     Gets the error that caused the transfer to fail.
        /// </summary>
        public ITransferIssue TransferError
        {
            get
            {
                // This is recomputed on every read from the issues and Status present at that
                // moment. It is not cached, so it can change as new issues arrive.
                return this.DetermineLastIssueForFailedTransfer();
            }
        }

        /// <summary>
        ///     Gets the last recorded transfer rate.
        /// </summary>
        /// <returns>
        ///     The last recorded transfer rate in megabits per second; if no data available, then 0.
        /// </returns>
        public double TransferRateMbps
        {
            get
            {
                // Both times must be set; otherwise the rate is 0 and the helper is never called.
                return (!this.EndTime.HasValue || !this.StartTime.HasValue) ? 0 : TransferHelper.CalculateTransferRateMbps(this.TotalTransferredBytes, (this.EndTime.Value - this.StartTime.Value).TotalSeconds);
            }
        }

        /// <summary>
        ///     Registers the issue.
        /// </summary>
        /// <param name="message">
        ///     The message.
        /// </param>
        /// <param name="attributes">
        ///     The attributes.
        /// </param>
        public void RegisterIssue(string message, IssueAttributes attributes)
        {
            this.RegisterIssue(message, null, attributes, null);
        }

        /// <summary>
        ///     Registers the issue.
        /// </summary>
        /// <param name="message">
        ///     The message.
        /// </param>
        /// <param name="path">
        ///     The path to the file that the error is associated with.
        /// </param>
        /// <param name="attributes">
        ///     The attributes.
        /// </param>
        /// <param name="code">
        ///     The code.
        /// </param>
        public void RegisterIssue(string message, TransferPath path, IssueAttributes attributes, int? code)
        {
            this.RegisterIssue(new TransferIssue
            {
                Message = message,
                Path = path,
                Attributes = attributes,
                Code = code
            });
        }

        /// <summary>
        ///     Registers the issue.
        /// </summary>
        /// <param name="issue">The issue.</param>
        /// <exception cref="ArgumentNullException">issue is a null reference.</exception>
        public void RegisterIssue(TransferIssue issue)
        {
            if (issue == null)
            {
                throw new ArgumentNullException(nameof(issue));
            }

            lock (SyncRoot)
            {
                // The index is taken and the issue added under one lock, so indexes are unique and
                // increase in the order issues are added to the list.
                this.issueIndex += 1;
                // This overwrites any Index the caller set on the passed instance, and the
                // caller's object itself is stored.
                issue.Index = this.issueIndex;
                this.registeredTransferIssues.Add(issue);
            }
        }

        /// <summary>
        /// Registers the issues.
        /// </summary>
        /// <param name="issues">The issues.</param>
        /// <exception cref="ArgumentNullException">issue is a null reference.</exception>
        public void RegisterIssues(IEnumerable<ITransferIssue> issues)
        {
            if (issues == null)
            {
                throw new ArgumentNullException(nameof(issues));
            }

            lock (SyncRoot)
            {
                // The caller's sequence is enumerated while the static lock is held, so a slow or
                // lazy sequence blocks every other result. Each item is copied, so the caller's
                // instances keep their own Index.
                foreach (ITransferIssue issueToRegister in issues)
                {
                    this.issueIndex += 1;
                    var issue = new TransferIssue(issueToRegister) { Index = this.issueIndex };
                    this.registeredTransferIssues.Add(issue);
                }
            }
        }

        /// <summary>
        ///     Registers the statistics.
        /// </summary>
        /// <param name="statistics">
        ///     The statistics.
        /// </param>
        public void RegisterStatistics(ITransferStatistics statistics)
        {
            if (statistics == null)
            {
                throw new ArgumentNullException(nameof(statistics));
            }


            lock (SyncRoot)
            {
                // this list is append only as we don't want to lose any statistics history.
                this.registeredStatistics.Add(statistics);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Determines the last issue before of failed transfer.
        /// </summary>
        /// <returns>
        ///     The last issue that caused the failure.
        ///     If none error issue was found, tries to get the first <see cref="IssueAttributes.Job" /> issue,
        ///     if this is not possible, returns the last job issue found.
        /// </returns>
        private ITransferIssue DetermineLastIssueForFailedTransfer()
        {
            lock (SyncRoot)
            {
                if (this.registeredTransferIssues.Count == 0)
                {
                    return null;
                }

                // Error issues sort first, then non-file before file, then by ascending index.
                // FirstOrDefault on Error therefore gives the earliest non-file error, or else the
                // earliest file error. For example, with [1 file error, 2 job error, 3 job error]
                // it picks 2. It is null when no issue carries the Error flag.
                var lastNonFileIssue = this.registeredTransferIssues.OrderBy(x => x.Attributes.HasFlag(IssueAttributes.Error) ? 0 : 1)
                    .ThenBy(y => y.Attributes.HasFlag(IssueAttributes.File))
                    .ThenBy(z => z.Index).FirstOrDefault(x => x.Attributes.HasFlag(IssueAttributes.Error));

                // Only for a Failed or Fatal status is a non-null issue guaranteed. It is chosen
                // in this order: the error picked above, then the highest-indexed issue among
                // those flagged Job (or, if none is flagged Job, among all issues), then a generic
                // error message.
                if (this.Status == TransferStatus.Failed || this.Status == TransferStatus.Fatal)
                {
                    return lastNonFileIssue
                           ?? this.registeredTransferIssues.OrderBy(y => y.Attributes.HasFlag(IssueAttributes.Job)).ThenBy(x => x.Index).LastOrDefault()
                           ?? new TransferIssue
                           {
                               Message = CoreStrings.TransferJobErrorMessage,
                               Attributes = IssueAttributes.Error
                           };
                }

                // For any other status the result may be null even though issues exist.
                return lastNonFileIssue;
            }
        }
        #endregion
    }
}
