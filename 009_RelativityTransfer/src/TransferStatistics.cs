namespace Relativity.Transfer
{
	using System;
	using System.Globalization;
	using System.Text;

	using Job;
	
	/// <summary>
	/// Represents the transfer statistics.
	/// </summary>
	public sealed class TransferStatistics : ITransferStatistics
	{
		/// <summary>
		/// The synchronize root.
		/// </summary>
		private static readonly object SyncRoot = new object();

		/// <summary>
		/// The transfer request.
		/// </summary>
		private readonly ITransferRequest transferRequest;

		/// <summary>
		/// The average transfer rate in megabits per second.
		/// </summary>
		private double averageTransferRateMbps;

		/// <summary>
		/// A flag that indicates there was a job error.
		/// </summary>
		private bool jobError;
		/// <summary>
		/// The error code that is associated with the job error.
		/// </summary>
		private long jobErrorCode;

		/// <summary>
		/// The error message that is associated with the job error.
		/// </summary>
		private string jobErrorMessage;

		/// <summary>
		/// The statistics end time.
		/// </summary>
		private DateTime? endTime;

		/// <summary>
		/// The Pre-calculation end time.
		/// </summary>
		private DateTime? preCalcEndTime;

		/// <summary>
		/// The start time for the pre-calculation.
		/// </summary>
		private DateTime? preCalcStartTime;
		/// <summary>
		/// The transfer progress percent.
		/// </summary>
		private double progress;

		/// <summary>
		/// The statistics order.
		/// </summary>
		private int order;

		/// <summary>
		/// The remaining time.
		/// </summary>
		private TimeSpan remainingTime;

		/// <summary>
		/// The retry count.
		/// </summary>
		private int retryCount;

		/// <summary>
		/// The statistics start time.
		/// </summary>
		private DateTime? startTime;

		/// <summary>
		/// The statistics identifier.
		/// </summary>
		private Guid statisticsId;

		/// <summary>
		/// The transfer rate in megabits per second.
		/// </summary>
		private double transferRateMbps;

		/// <summary>
		/// The transfer time in seconds.
		/// </summary>
		private double transferTimeSeconds;

		/// <summary>
		/// The total bad path errors.
		/// </summary>
		private long totalBadPathErrors;

		/// <summary>
		/// The total failed files.
		/// </summary>
		private long totalFailedFiles;
		/// <summary>
		/// The total fatal errors.
		/// </summary>
		private long totalFatalErrors;

		/// <summary>
		/// The total file permission errors.
		/// </summary>
		private long totalFilePermissionErrors;

		/// <summary>
		/// The total files not found.
		/// </summary>
		private long totalFilesNotFound;

		/// <summary>
		/// The total request bytes.
		/// </summary>
		private long totalRequestBytes;

		/// <summary>
		/// The total request files.
		/// </summary>
		private long totalRequestFiles;

		/// <summary>
		/// The total skipped files.
		/// </summary>
		private long totalSkippedFiles;

		/// <summary>
		/// The total transferred bytes.
		/// </summary>
		private long totalTransferredBytes;

		/// <summary>
		/// The total transferred files.
		/// </summary>
		private long totalTransferredFiles;

		/// <summary>
		/// The total files identified as malware.
		/// </summary>
		private long totalFilesIdentifiedAsMalware;

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferStatistics"/> class.
		/// </summary>
		/// <param name="request">The transfer request.</param>
		/// <exception cref="ArgumentNullException">transferRequest is a null reference.</exception>
		public TransferStatistics(ITransferRequest request)
		{
			// The request is the only value never replaced later: it is readonly and Clear does
			// not touch it.
			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			this.AverageTransferRateMbps = 0;
			this.EndTime = null;
			// Each new instance gets a fresh identifier; only the copy constructor keeps an
			// existing one.
			this.Id = Guid.NewGuid();
			this.JobError = false;
			this.JobErrorMessage = null;
			this.JobErrorCode = 0;
			this.PreCalcEndTime = null;
			this.PreCalcStartTime = null;
			this.RemainingTime = TimeSpan.Zero;
			this.RetryAttempt = 0;
			this.StartTime = null;
			this.TotalFailedFiles = 0;
			this.TotalFatalErrors = 0;
			this.TotalFilesNotFound = 0;
			this.TotalFilePermissionsErrors = 0;
			this.TotalBadPathErrors = 0;
			this.TotalRequestBytes = 0;
			this.TotalRequestFiles = 0;
			this.TotalSkippedFiles = 0;
			this.TotalTransferredBytes = 0;
			this.TotalTransferredFiles = 0;

			this.transferRequest = request;
			this.TransferTimeSeconds = 0;
			// The private field is set directly here, whereas the copy constructor copies it from
			// the source.
			this.transferRateMbps = 0;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferStatistics"/> class.
		/// </summary>
		/// <param name="source">The source to create the statistics from.</param>
		/// <exception cref="ArgumentNullException">source is a null reference.</exception>
		public TransferStatistics(ITransferStatistics source)
		{
			if (source == null)
			{
				throw new ArgumentNullException(nameof(source));
			}

			this.Order = source.Order;
			this.Progress = source.Progress;
			this.TotalFilesIdentifiedAsMalware = source.TotalFilesIdentifiedAsMalware;
			this.TransferRateMbps = source.TransferRateMbps;
			this.AverageTransferRateMbps = source.AverageTransferRateMbps;
			this.EndTime = source.EndTime;
			this.Id = source.Id;
			this.JobError = source.JobError;
			this.JobErrorCode = source.JobErrorCode;
			this.JobErrorMessage = source.JobErrorMessage;
			this.PreCalcEndTime = source.PreCalcEndTime;
			this.PreCalcStartTime = source.PreCalcStartTime;
			this.RemainingTime = source.RemainingTime;
			this.RetryAttempt = source.RetryAttempt;
			this.StartTime = source.StartTime;
			this.TotalFailedFiles = source.TotalFailedFiles;
			this.TotalFatalErrors = source.TotalFatalErrors;
			this.TotalFilesNotFound = source.TotalFilesNotFound;
			this.TotalFilePermissionsErrors = source.TotalFilePermissionsErrors;
			this.TotalBadPathErrors = source.TotalBadPathErrors;
			this.TotalRequestBytes = source.TotalRequestBytes;
			this.TotalRequestFiles = source.TotalRequestFiles;
			this.TotalSkippedFiles = source.TotalSkippedFiles;
			this.TotalTransferredBytes = source.TotalTransferredBytes;
			this.TotalTransferredFiles = source.TotalTransferredFiles;

			// Only the reference to the request is copied, so the copy and its source share the
			// same request object.
			this.transferRequest = source.Request;
			this.TransferTimeSeconds = source.TransferTimeSeconds;
		}

		/// <summary>
		/// Gets or sets the average transfer rate in megabits per second.
		/// </summary>
		public double AverageTransferRateMbps
		{
			get
			{
				// Each property locks separately, so reading several properties in a row is not an
				// atomic snapshot. The static lock is also shared by all instances.
				lock (SyncRoot)
				{
					return this.averageTransferRateMbps;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.averageTransferRateMbps = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the statistics end time.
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
		/// Gets or sets a unique identifier for the statistics.
		/// </summary>
		public Guid Id
		{
			get
			{
				lock (SyncRoot)
				{
					return this.statisticsId;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.statisticsId = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether there was a critical job error.
		/// </summary>
		public bool JobError
		{
			get
			{
				lock (SyncRoot)
				{
					return this.jobError;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.jobError = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the error that caused of job failure.
		/// </summary>
		public long JobErrorCode
		{
			get
			{
				lock (SyncRoot)
				{
					return this.jobErrorCode;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.jobErrorCode = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the error message.
		/// </summary>
		public string JobErrorMessage
		{
			get
			{
				lock (SyncRoot)
				{
					return this.jobErrorMessage;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.jobErrorMessage = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the order.
		/// </summary>
		public int Order
		{
			get
			{
				lock (SyncRoot)
				{
					return this.order;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.order = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the pre-calculation end time.
		/// </summary>
		public DateTime? PreCalcEndTime
		{
			get
			{
				lock (SyncRoot)
				{
					return this.preCalcEndTime;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.preCalcEndTime = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the start date and time for the pre-calculation.
		/// </summary>
		public DateTime? PreCalcStartTime
		{
			get
			{
				lock (SyncRoot)
				{
					return this.preCalcStartTime;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.preCalcStartTime = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the transfer progress.
		/// </summary>
		public double Progress
		{
			get
			{
				lock (SyncRoot)
				{
					return this.progress;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.progress = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the remaining time for the file transfer operation.
		/// </summary>
		public TimeSpan RemainingTime
		{
			get
			{
				lock (SyncRoot)
				{
					return this.remainingTime;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.remainingTime = value;
				}
			}
		}

		/// <summary>
		/// Gets the transfer request.
		/// </summary>
		public ITransferRequest Request
		{
			get
			{
				lock (SyncRoot)
				{
					return this.transferRequest;
				}
			}
		}

		/// <summary>
		/// Gets or sets the amount of times that a retry was attempted.
		/// </summary>
		public int RetryAttempt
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
		/// Gets or sets the transfer statistics start time.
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
		/// Gets or sets the total bad path errors.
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
		/// Gets or sets the total failed files.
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
		/// Gets or sets the total files that were not found.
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
		/// Gets or sets the total fatal errors that occurred.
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
		/// Gets or sets the total file permission errors.
		/// </summary>
		public long TotalFilePermissionsErrors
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
        ///     Gets or sets the total files identified as malware.
        /// </summary>
        public long TotalFilesIdentifiedAsMalware
        {
            get
            {
                lock (SyncRoot)
                {
                    return this.totalFilesIdentifiedAsMalware;
                }
            }

            set
            {
                lock (SyncRoot)
                {
                    this.totalFilesIdentifiedAsMalware = value;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the total bytes to send.
        /// </summary>
        public long TotalRequestBytes
		{
			get
			{
				lock (SyncRoot)
				{
					return this.totalRequestBytes;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.totalRequestBytes = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the total files to send.
		/// </summary>
		public long TotalRequestFiles
		{
			get
			{
				lock (SyncRoot)
				{
					return this.totalRequestFiles;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.totalRequestFiles = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the total skipped files.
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
		/// Gets or sets the total transferred bytes.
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
		/// Gets or sets the total transferred files.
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
		/// Gets or sets the transfer rate in megabits per second (Mbps).
		/// </summary>
		public double TransferRateMbps
		{
			get
			{
				lock (SyncRoot)
				{
					return this.transferRateMbps;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.transferRateMbps = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets the time that it took to transfer in seconds.
		/// </summary>
		public double TransferTimeSeconds
		{
			get
			{
				lock (SyncRoot)
				{
					return this.transferTimeSeconds;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					this.transferTimeSeconds = value;
				}
			}
		}

        /// <summary>
        ///     Clears this instance.
        /// </summary>
        public void Clear()
		{
			// Id, the request, Order, Progress, TransferRateMbps and TotalFilesIdentifiedAsMalware
			// keep their values after a clear.
			this.AverageTransferRateMbps = 0;
			this.EndTime = null;
			this.JobError = false;
			this.JobErrorMessage = null;
			this.JobErrorCode = 0;
			this.PreCalcEndTime = null;
			this.PreCalcStartTime = null;
			this.RemainingTime = TimeSpan.Zero;
			this.RetryAttempt = 0;
			this.StartTime = null;
			this.TotalFailedFiles = 0;
			this.TotalFatalErrors = 0;
			this.TotalFilesNotFound = 0;
			this.TotalFilePermissionsErrors = 0;
			this.TotalBadPathErrors = 0;
			this.TotalRequestBytes = 0;
			this.TotalRequestFiles = 0;
			this.TotalSkippedFiles = 0;
			this.TotalTransferredBytes = 0;
			this.TotalTransferredFiles = 0;
			this.TransferTimeSeconds = 0;
		}

		/// <summary>
		/// Performs a deep copy of the statistics instance.
		/// </summary>
		/// <returns>A deep copy.</returns>
		public ITransferStatistics DeepCopy()
		{
			// The copy goes through the copy constructor, so it carries over only the fields that
			// constructor assigns.
			return new TransferStatistics(this);
		}

		/// <summary>
		/// Assign total values to statistics.
		/// </summary>
		/// <param name="totals">The totals value that will be assigned.</param>
		internal void AssignTotals(IStatisticsTotals totals)
		{
			// totals must not be null. Malware is written to the field directly; every other total
			// goes through its locked setter.
			this.TotalRequestBytes = totals.TotalRequestBytes;
			this.TotalRequestFiles = totals.TotalRequestFiles;
			this.TotalSkippedFiles = totals.TotalSkippedFiles;
			this.TotalTransferredBytes = totals.TotalTransferredBytes;
			this.TotalTransferredFiles = totals.TotalTransferredFiles;
			this.TotalFilesNotFound = totals.TotalFilesNotFound;
			this.TotalFilePermissionsErrors = totals.TotalFilePermissionErrors;
			this.TotalBadPathErrors = totals.TotalBadPathErrors;
			this.TotalFailedFiles = totals.TotalFailedFiles;
			this.TotalFatalErrors = totals.TotalFatalErrors;
			this.totalFilesIdentifiedAsMalware = totals.TotalFilesIdentifiedAsMalware;
		}

		/// <summary>
		/// Returns a string that represents the current object.
		/// </summary>
		/// <returns>
		/// A string that represents the current object.
		/// </returns>
		public override string ToString()
		{
			var stats = new StringBuilder();
			stats.AppendLine("Transfer Statistics:");
			stats.AppendLine($"Id = {this.Id}");
			stats.AppendLine($"RetryAttempt = {this.RetryAttempt}");
			stats.AppendLine($"AverageTransferRateMbps = {this.AverageTransferRateMbps}");
			stats.AppendLine($"TransferTimeSeconds = {this.TransferTimeSeconds}");
			stats.AppendLine($"RemainingTime = {this.RemainingTime}");
			// Dates are formatted with the invariant culture, so the output does not depend on the
			// machine's locale.
			stats.AppendLine("StartTime = " + ValueOrDefault(this.StartTime, "[NULL]"));
			stats.AppendLine("EndTime = " + ValueOrDefault(this.EndTime, "[NULL]"));
			stats.AppendLine("PreCalcStartTime = " + ValueOrDefault(this.PreCalcStartTime, "[NULL]"));
			stats.AppendLine("PreCalcEndTime = " + ValueOrDefault(this.PreCalcEndTime, "[NULL]"));
			stats.AppendLine($"JobError = {this.JobError}");
			stats.AppendLine($"JobErrorCode = {this.JobErrorCode}");
			// Both a null message and an empty one print as [NULL].
			stats.AppendLine("JobErrorMessage = " + ValueOrDefault(this.JobErrorMessage, "[NULL]"));
			stats.AppendLine($"TotalFatalErrors = {this.TotalFatalErrors}");
			stats.AppendLine($"TotalFilesIdentifiedAsMalware = {this.TotalFilesIdentifiedAsMalware}");
			stats.AppendLine($"TotalFilesNotFound = {this.TotalFilesNotFound}");
			stats.AppendLine($"TotalFilePermissionsErrors = {this.TotalFilePermissionsErrors}");
			stats.AppendLine($"TotalBadPathErrors = {this.TotalBadPathErrors}");
			stats.AppendLine($"TotalRequestBytes = {this.TotalRequestBytes}");
			stats.AppendLine($"TotalRequestFiles = {this.TotalRequestFiles}");
			stats.AppendLine($"TotalFailedFiles = {this.TotalFailedFiles}");
			stats.AppendLine($"TotalSkippedFiles = {this.TotalSkippedFiles}");
			stats.AppendLine($"TotalTransferredBytes = {this.TotalTransferredBytes}");
			stats.AppendLine($"TotalTransferredFiles = {this.TotalTransferredFiles}");
			return stats.ToString();
		}

		/// <summary>
		/// Value or default.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <param name="default">The default.</param>
		/// <returns>
		/// Primary or default value.
		/// </returns>
		private static string ValueOrDefault(DateTime? value, string @default)
		{
			if (!value.HasValue)
			{
				return @default;
			}

			return value.Value.ToString(CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Value or default.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <param name="default">The default.</param>
		/// <returns>
		/// Primary or default value.
		/// </returns>
		private static string ValueOrDefault(string value, string @default)
		{
			if (string.IsNullOrEmpty(value))
			{
				return @default;
			}

			return value;
		}
	}
}
