namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Collections.ObjectModel;
	using System.Linq;
	using System.Threading;

	using Relativity.Transfer.Job;
	using Relativity.Transfer.Paths;

	/// <summary>
	/// Generic job service.
	/// </summary>
	public class TransferJobService : ITransferJobService
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="TransferJobService"/> class.
		/// </summary>
		/// <param name="request">Transfer request.</param>
		/// <param name="configuration">A configuration.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="token">The transfer token.</param>
		public TransferJobService(
			ITransferRequest request,
			ClientConfiguration configuration,
			ITransferLog log,
			CancellationToken token)
			: this(request, configuration, new PrimaryKeyGenerator(), null, log, token)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferJobService"/> class.
		/// </summary>
		/// <param name="request">The transfer request.</param>
		/// <param name="configuration">A job configuration.</param>
		/// <param name="primaryKeyGenerator">The primary key generator.</param>
		/// <param name="alternateKeyGenerator">The alternate key generator.</param>
		/// <param name="log">The object representing transfer log.</param>
		/// <param name="token">The cancellation token.</param>
		public TransferJobService(
			ITransferRequest request,
			ClientConfiguration configuration,
			ITransferPathKeyGenerator primaryKeyGenerator,
			ITransferPathKeyGenerator alternateKeyGenerator,
			ITransferLog log,
			CancellationToken token)
		{
			// The request, configuration and log are required; both key generators are passed on
			// as given, and the alternate one may be null.
			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.configuration = configuration;
			this.request = request;
			this.remainingTimeCalculator = new RemainingTimeCalculator(GlobalSettings.Instance);
			// In memory saving mode the statistics totals must read from the same wrapped job path
			// repository that the service writes to, so one instance is shared by both.
			if (this.configuration.SavingMemoryMode)
			{
				var memorySavingJobTransferPathRepository =
					new MemorySavingJobTransferPathRepository(new JobTransferPathRepository(
						primaryKeyGenerator,
						alternateKeyGenerator));
				this.statisticsCalculator =
					new StatisticsCalculator(new MemorySavingStatisticsTotalsCalculator(
						memorySavingJobTransferPathRepository,
						log));
				this.jobTransferPathRepository = memorySavingJobTransferPathRepository;
				this.transferPathRepository =
					new MemorySavingTransferPathRepository(new TransferPathRepository());
			}
			else
			{
				this.jobTransferPathRepository = new JobTransferPathRepository(
					primaryKeyGenerator,
					alternateKeyGenerator);
				this.statisticsCalculator =
					new StatisticsCalculator(new StatisticsTotalsCalculator(
						this.jobTransferPathRepository,
						log));

				this.transferPathRepository = new TransferPathRepository();
			}

			// Statistics must exist before the publisher guard is built, because the guard is
			// given this instance.
			this.Statistics = new TransferStatistics(request);
			this.RetryablePathChecker = new RetryablePathStatusChecker(this.configuration);
			this.transferStatisticsPublisherGuard =
				new TransferStatisticsPublisherGuard(this.Statistics);
			this.log = log;
			this.token = token;
		}

		/// <summary>
		/// Gets or sets the path status checker determines if the path is retryable.
		/// </summary>
		public IPathStatusChecker RetryablePathChecker { get; set; }

		/// <summary>
		/// Gets list of issues associated with the job service.
		/// </summary>
		public IReadOnlyCollection<ITransferIssue> Issues => this.issues;

		/// <summary>
		/// Gets a number of job transfer paths saved within the job service.
		/// </summary>
		public long JobTransferPathCount => this.jobTransferPathRepository.Count;

		/// <summary>
		/// Gets a number of request transfer paths saved within the job service.
		/// </summary>
		public long RequestTransferPathCount => this.transferPathRepository.Count;

		/// <summary>
		/// Gets statistics that are calculated by the job service.
		/// </summary>
		public TransferStatistics Statistics { get; }

		/// <summary>
		/// Calculates statistics.
		/// </summary>
		/// <returns>Returns the calculated statistics.</returns>
		public virtual ITransferStatistics CalculateStatistics()
		{
			// Remaining time is derived from the freshly calculated totals, so it must be computed
			// after them.
			var result = this.statisticsCalculator.Calculate(this.Statistics);
			result.RemainingTime = this.remainingTimeCalculator.Calculate(result);

			// Derived values are copied back into the live Statistics so that later publishes and
			// SaveStatistics carry the latest figures.
			this.Statistics.AverageTransferRateMbps = result.AverageTransferRateMbps;
			this.Statistics.TransferRateMbps = result.TransferRateMbps;
			this.Statistics.RemainingTime = result.RemainingTime;
			this.Statistics.Progress = result.Progress;

			this.Statistics.TotalFilesNotFound = result.TotalFilesNotFound;
			this.Statistics.TotalFilePermissionsErrors = result.TotalFilePermissionsErrors;
			this.Statistics.TotalBadPathErrors = result.TotalBadPathErrors;
			this.Statistics.TotalFailedFiles = result.TotalFailedFiles;
			this.Statistics.TotalFatalErrors = result.TotalFatalErrors;
			this.Statistics.TotalSkippedFiles = result.TotalSkippedFiles;
			this.Statistics.TotalFilesIdentifiedAsMalware = result.TotalFilesIdentifiedAsMalware;
			return result;
		}

		/// <summary>
		/// Calculates transfer status.
		/// </summary>
		/// <returns>Returns transfer status.</returns>
		public virtual TransferStatus CalculateTransferStatus()
		{
			// Cancellation wins over any computed status and skips the statistics work.
			if (this.token.IsCancellationRequested)
			{
				return TransferStatus.Canceled;
			}

			var statistics = this.CalculateStatistics();
			var statusProvider = new TransferStatusProvider(this.configuration);
			return statusProvider.GetTransferStatus(statistics);
		}

		/// <summary>
		/// Clears job service.
		/// </summary>
		public void Clear()
		{
			this.jobTransferPathRepository.Clear();
			this.transferPathRepository.Clear();
			this.statisticsCalculator.Clear();
			this.remainingTimeCalculator.Clear();
			// Clearing the timestamps makes the next PublishStatistics call publish at once.
			this.logStatisticsTimestamp = null;
			this.transferStatisticsTimestamp = null;
		}

		/// <summary>
		/// Clears transfer issue list.
		/// </summary>
		public void ClearTransferIssueList() { lock (SyncRoot) { while (!this.issues.IsEmpty) { this.issues.TryTake(out _); } } }

		/// <summary>
		/// Gets job transfer path.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <returns>Returns job transfer path with specified key.</returns>
		public virtual JobTransferPath GetJobTransferPath(TransferPath path)
		{
			return this.jobTransferPathRepository.SelectByKey(path);
		}

		/// <summary>
		/// Gets job transfer path.
		/// </summary>
		/// <param name="path">The source path.</param>
		/// <returns>Returns job transfer path with specified key.</returns>
		public virtual JobTransferPath GetJobTransferPath(string path)
		{
			return this.jobTransferPathRepository.SelectByKey(path);
		}

		/// <summary>
		/// Gets job transfer paths.
		/// </summary>
		/// <returns>Returns job transfer paths.</returns>
		public virtual IReadOnlyCollection<JobTransferPath> GetJobTransferPaths()
		{
			return this.jobTransferPathRepository.SelectAll().ToList();
		}

		/// <summary>
		/// Gets retryable request transfer paths.
		/// </summary>
		/// <returns>Returns retryable transfer paths.</returns>
		public virtual IReadOnlyCollection<TransferPath> GetRetryableRequestTransferPaths()
		{
			// Once canceled, nothing is offered for retry.
			if (this.token.IsCancellationRequested)
			{
				return new ReadOnlyCollection<TransferPath>(new List<TransferPath>());
			}

			// Each request path is matched to its job path by key, and only those whose status the
			// checker accepts are kept.
			var pathsToRetry = this.transferPathRepository.SelectAll()
				.Select(path => new { path, jobTransferPath = this.jobTransferPathRepository.SelectByKey(path) })
				.Where(a => this.RetryablePathChecker.IsRetrayable(a.jobTransferPath.Status))
				.Select(a => a.path).ToList();

			var pathsWithoutTargetPath = pathsToRetry.Count(x => string.IsNullOrEmpty(x.TargetPath));
			if (pathsWithoutTargetPath > 0)
			{
				this.log.LogTransferWarning(this.request, "Among paths to retry {PathsWithNoTargetPathCount} of them have no target path set.", pathsWithoutTargetPath);
			}

			// These figures are only logged; unlike CalculateStatistics, this does not update
			// Statistics or compute remaining time.
			ITransferStatistics statistics = this.statisticsCalculator.Calculate(this.Statistics);
			this.log.LogTransferInformation(this.request, $"Requested statistics: total files: {statistics.TotalRequestFiles}, total bytes: {statistics.TotalRequestBytes}");
			this.log.LogTransferInformation(this.request, $"Transferred statistics: total files: {statistics.TotalTransferredFiles}, total bytes: {statistics.TotalTransferredBytes}");
			// For three retried paths of 10, 20 and 30 bytes this logs "total files: 3, total
			// bytes: 60".
			long[] bytes = pathsToRetry.Select(x => x.Bytes).ToArray();
			this.log.LogTransferInformation(this.request, $"Retried statistics: total files: {bytes.Count()}, total bytes: {bytes.Sum()}");
			return pathsToRetry;
		}

		/// <summary>
		/// Gets request transfer path.
		/// </summary>
		/// <param name="path">The source path.</param>
		/// <returns>Returns request transfer path with specified key.</returns>
		public virtual TransferPath GetRequestTransferPath(string path)
		{
			return this.transferPathRepository.SelectByKey(path);
		}

		/// <summary>
		/// Gets request transfer paths.
		/// </summary>
		/// <returns>Returns request transfer paths.</returns>
		public virtual IReadOnlyCollection<TransferPath> GetRequestTransferPaths()
		{
			// In memory saving mode Save(JobTransferPath) deletes request paths as job paths are
			// recorded, so the full request list no longer exists.
			if (this.configuration.SavingMemoryMode)
			{
				throw new InvalidOperationException(
					"Requested transfer paths are not available in saving memory mode.");
			}

			return this.transferPathRepository.SelectAll().ToList();
		}

		/// <summary>
		/// Increments retry attempt property.
		/// </summary>
		public void IncrementRetryAttempt()
		{
			this.Statistics.RetryAttempt++;
		}

		/// <summary>
		/// Determines if the status is completed.
		/// </summary>
		/// <param name="status">The status to check.</param>
		/// <returns>Returns true if the status is completed; otherwise false.</returns>
		public bool IsCompleted(TransferPathStatus status)
		{
			return this.RetryablePathChecker.IsCompleted(status);
		}

		/// <summary>
		/// Determines if the status is retryable/retrayable.
		/// </summary>
		/// <param name="status">The status to check.</param>
		/// <returns>Returns true if retryable; otherwise false.</returns>
		public bool IsRetrayable(TransferPathStatus status)
		{
			return this.RetryablePathChecker.IsRetrayable(status);
		}

		/// <summary>
		/// Publishes statistics.
		/// </summary>
		/// <param name="force">Value indicating whether statistics publishing is forced.</param>
		public virtual void PublishStatistics(bool force)
		{
			if (this.token.IsCancellationRequested)
			{
				return;
			}

			// SyncRoot is static, so publishing is serialized across all service instances, not
			// just this one.
			lock (SyncRoot)
			{
				// Both checks use the same instant so the log and the callers' statistics are
				// judged against one clock reading.
				var now = DateTime.Now;
				var isTimeToPublishLog = ShouldPublishLogStatistics(force, now);
				var isTimeToPublishTransferStatistics = ShouldPublishTransferStatistics(force, now);

				if (!isTimeToPublishLog && !isTimeToPublishTransferStatistics)
				{
					return;
				}

				var result = this.CalculateStatistics();

				// The timestamp is taken after the calculation, so the interval runs from the end
				// of a publish. With a 10 second rate and a publish ending at 0 s, a call at 9 s
				// is skipped and one at 10 s publishes.
				var publishCompleteTimestamp = DateTime.Now;
				// When the guard refuses, the timestamp is left unchanged so the next call tries
				// again.
				if (isTimeToPublishTransferStatistics &&
					this.transferStatisticsPublisherGuard.CanPublish(result))
				{
					this.request.Context?.PublishTransferStatistics(this.request, result);
					this.transferStatisticsTimestamp = publishCompleteTimestamp;
				}

				if (isTimeToPublishLog)
				{
					this.log.LogTransferStatistics(this.request, result);
					this.logStatisticsTimestamp = publishCompleteTimestamp;
				}
			}
		}

		/// <summary>
		/// Registers an issue.
		/// </summary>
		/// <param name="issue">The transfer issue.</param>
		public void RegisterIssue(ITransferIssue issue)
		{
			if (issue == null)
			{
				throw new ArgumentNullException(nameof(issue));
			}

			// The bag accepts concurrent adds without taking SyncRoot.
			this.issues.Add(issue);
		}

		/// <summary>
		/// Removes retryable transfer paths.
		/// </summary>
		/// <param name="paths">The transfer paths.</param>
		public virtual void RemoveRetryableTransferPaths(IEnumerable<TransferPath> paths)
		{
			// Cancellation is checked before the null check, so a null list with a canceled token
			// returns without an exception.
			if (this.token.IsCancellationRequested)
			{
				return;
			}

			if (paths == null)
			{
				throw new ArgumentNullException(nameof(paths));
			}

			foreach (var transferPath in paths)
			{
				// Deletion stops part way through when cancellation arrives between paths.
				if (this.token.IsCancellationRequested)
				{
					return;
				}

				this.transferPathRepository.Delete(transferPath);
			}
		}

		/// <summary>
		/// Resets retry attempt property.
		/// </summary>
		public void ResetRetryAttempt()
		{
			this.Statistics.RetryAttempt = 0;
		}

		/// <summary>
		/// Saves job transfer path.
		/// </summary>
		/// <param name="path">The job transfer path.</param>
		public virtual void Save(JobTransferPath path)
		{
			if (this.token.IsCancellationRequested)
			{
				return;
			}

			// In memory saving mode the request copy is dropped once its job path is recorded, to
			// keep only one entry per path.
			if (this.configuration.SavingMemoryMode)
			{
				this.transferPathRepository.Delete(path);
			}

			this.jobTransferPathRepository.Upsert(path);
		}

		/// <summary>
		/// Saves transfer path.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <returns>Returns the job transfer path created for the path.</returns>
		public virtual JobTransferPath Save(TransferPath path)
		{
			// The result is built before the cancellation check, so callers always get an object
			// even when nothing was stored.
			var result = new JobTransferPath
			{
				Path = path,
				RetryCount = 0,
				Status = TransferPathStatus.None,
				Index = 0
			};

			if (this.token.IsCancellationRequested)
			{
				return result;
			}

			this.transferPathRepository.Upsert(path);
			this.jobTransferPathRepository.Upsert(result);
			return result;
		}

		/// <summary>
		/// Saves transfer path.
		/// </summary>
		/// <param name="path">The transfer path.</param>
		/// <returns>Returns the job transfer path created for the path.</returns>
		public virtual JobTransferPath Save(string path)
		{
			// Order is one based on the current job path count; Convert.ToInt32 throws
			// OverflowException if the count passes int.MaxValue.
			var order = Convert.ToInt32(this.jobTransferPathRepository.Count + 1);
			var transferPath = new TransferPath
			{
				Direction = this.request.Direction,
				Order = order,
				SourcePath = path,
				TargetFileName = null,
				TargetPath = this.request.TargetPath
			};

			// The request path is stored even when canceled; only the job path upsert is skipped.
			this.transferPathRepository.Upsert(transferPath);

			var result = new JobTransferPath
			{
				Path = transferPath,
				RetryCount = 0,
				Status = TransferPathStatus.Started,
				Index = 0
			};

			if (this.token.IsCancellationRequested)
			{
				return result;
			}

			this.jobTransferPathRepository.Upsert(result);
			return result;
		}

		/// <summary>
		/// Saves statistics.
		/// </summary>
		public virtual void SaveStatistics()
		{
			if (this.token.IsCancellationRequested)
			{
				return;
			}

			// A copy is saved so that clearing the live Statistics below does not alter the stored
			// snapshot.
			var statistics = new TransferStatistics(this.Statistics);
			this.statisticsCalculator.Save(statistics);
			this.Statistics.Clear();
			this.Statistics.Id = Guid.NewGuid();
			// Order equals the number of snapshots saved so far, for example 2 after two calls.
			this.Statistics.Order = this.statisticsCalculator.Count;
			// The retry attempt survives the reset because Clear wipes it along with the totals.
			this.Statistics.RetryAttempt = statistics.RetryAttempt;
			this.logStatisticsTimestamp = null;
			this.transferStatisticsTimestamp = null;
			this.remainingTimeCalculator.Clear();
		}

		private static readonly object SyncRoot = new object();

		private readonly RemainingTimeCalculator remainingTimeCalculator;

		private readonly IStatisticsCalculator statisticsCalculator;

		private readonly ITransferStatisticsPublisherGuard transferStatisticsPublisherGuard;

		private readonly ITransferRequest request;

		private readonly ITransferLog log;

		private readonly ClientConfiguration configuration;

		private readonly ITransferPathRepository transferPathRepository;

		private readonly IJobTransferPathRepository jobTransferPathRepository;

		private readonly ConcurrentBag<ITransferIssue> issues = new ConcurrentBag<ITransferIssue>();

		private DateTime? logStatisticsTimestamp;

		private DateTime? transferStatisticsTimestamp;

		private CancellationToken token;

		private bool ShouldPublishLogStatistics(bool force, DateTime now)
		{
			// The global switch overrides force: when logging is off nothing is logged even on a
			// forced publish.
			if (!GlobalSettings.Instance.StatisticsLogEnabled)
			{
				return false;
			}

			if (force)
			{
				return true;
			}

			// With no previous log the first call always publishes.
			if (!this.logStatisticsTimestamp.HasValue)
			{
				return true;
			}

			return (now - this.logStatisticsTimestamp.Value).TotalSeconds >=
				GlobalSettings.Instance.StatisticsLogIntervalSeconds;
		}

		private bool ShouldPublishTransferStatistics(bool force, DateTime now)
		{
			// Without a context, or with statistics disabled on it, callers never receive
			// statistics, even when forced.
			if (this.request.Context == null || !this.request.Context.StatisticsEnabled)
			{
				return false;
			}

			if (force)
			{
				return true;
			}

			if (!this.transferStatisticsTimestamp.HasValue)
			{
				return true;
			}

			var timeFromLastPublish = (now - this.transferStatisticsTimestamp.Value).TotalSeconds;
			return this.request.Context != null &&
				timeFromLastPublish >= this.request.Context.StatisticsRateSeconds;
		}
	}
}
