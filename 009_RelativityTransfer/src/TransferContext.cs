namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;

	/// <summary>
	/// A transfer request's event hub: the jobs and clients publish the request's status, its paths'
	/// progress and issues, retries and statistics here, and the caller subscribes to the events.
	/// Events are queued and raised in order, one at a time, by the subscriber: the publishing thread that finds
	/// none at work raises its own event and any queued meanwhile.
	/// </summary>
	public sealed class TransferContext
	{
		public const double DefaultStatisticsRateSeconds = 2.0;

		public const double DefaultLargeFileProgressRateSeconds = 1.0;

		private readonly object syncRoot = new object();

		private readonly object subscriberRoot = new object();

		private readonly ConcurrentQueue<Action> queuedEvents = new ConcurrentQueue<Action>();

		private volatile int subscriberRun;

		private DateTime? lastStatisticsTimestamp;

		public TransferContext()
		{
			this.StatisticsEnabled = true;
			this.StatisticsRateSeconds = DefaultStatisticsRateSeconds;
			this.LargeFileProgressEnabled = false;
			this.LargeFileProgressRateSeconds = DefaultLargeFileProgressRateSeconds;
		}

		public event EventHandler<LargeFileProgressEventArgs> LargeFileProgress;

		public event EventHandler<TransferJobRetryEventArgs> TransferJobRetry;

		public event EventHandler<TransferPathIssueEventArgs> TransferPathIssue;

		public event EventHandler<TransferPathProgressEventArgs> TransferPathProgress;

		public event EventHandler<TransferRequestEventArgs> TransferRequest;

		public event EventHandler<TransferStatisticsEventArgs> TransferStatistics;

		/// <summary>
		/// Gets or sets whether large files report their progress while they transfer.
		/// </summary>
		public bool LargeFileProgressEnabled { get; set; }

		/// <summary>
		/// Gets or sets the least number of seconds between two progress reports of one large file.
		/// </summary>
		public double LargeFileProgressRateSeconds { get; set; }

		/// <summary>
		/// Gets or sets whether the job publishes its statistics while it runs.
		/// </summary>
		public bool StatisticsEnabled { get; set; }

		/// <summary>
		/// Gets or sets the least number of seconds between two statistics publications.
		/// </summary>
		public double StatisticsRateSeconds { get; set; }

		/// <summary>
		/// Forgets what the last run published and drops the events still queued, so a new run starts afresh.
		/// </summary>
		/// <param name="stopSubscriber">Given when the run stops for a retry: the subscriber stops after the event it raises.</param>
		public void Clear(bool stopSubscriber = false)
		{
			lock (this.syncRoot)
			{
				this.lastStatisticsTimestamp = null;
				while (this.queuedEvents.TryDequeue(out _))
				{
				}

				if (stopSubscriber)
				{
					this.subscriberRun++;
				}
			}
		}

		public void PublishLargeFileProgress(LargeFileProgressEventArgs args)
		{
			if (args == null)
			{
				throw new ArgumentNullException(nameof(args));
			}

			if (this.LargeFileProgressEnabled)
			{
				this.Raise(() => this.LargeFileProgress?.Invoke(this, args));
			}
		}

		public void PublishTransferJobRetry(ITransferRequest request, int count, int maxAttempts)
		{
			this.Raise(() => this.TransferJobRetry?.Invoke(this, new TransferJobRetryEventArgs(request, count, maxAttempts)));
		}

		public void PublishTransferPathIssue(ITransferRequest request, ITransferIssue issue)
		{
			this.Raise(() => this.TransferPathIssue?.Invoke(this, new TransferPathIssueEventArgs(request, issue)));
		}

		public void PublishTransferPathProgress(ITransferRequest request, TransferPathResult result)
		{
			this.Raise(() => this.TransferPathProgress?.Invoke(this, new TransferPathProgressEventArgs(request, result)));
		}

		public void PublishTransferRequest(ITransferRequest request, TransferRequestStatus status)
		{
			this.Raise(() => this.TransferRequest?.Invoke(this, new TransferRequestEventArgs(request, status)));
		}

		public void PublishTransferStatistics(ITransferRequest request, ITransferStatistics statistics)
		{
			this.PublishTransferStatistics(request, statistics, true);
		}

		/// <summary>
		/// Publishes the statistics when forced, or when <see cref="StatisticsRateSeconds"/> have passed since the last ones.
		/// </summary>
		public void PublishTransferStatistics(ITransferRequest request, ITransferStatistics statistics, bool force)
		{
			if (!this.StatisticsEnabled)
			{
				return;
			}

			lock (this.syncRoot)
			{
				DateTime now = DateTime.Now;
				if (!force && this.lastStatisticsTimestamp.HasValue && (now - this.lastStatisticsTimestamp.Value).TotalSeconds < this.StatisticsRateSeconds)
				{
					return;
				}

				this.lastStatisticsTimestamp = now;
			}

			this.Raise(() => this.TransferStatistics?.Invoke(this, new TransferStatisticsEventArgs(request, statistics)));
		}

		private void Raise(Action raise)
		{
			this.queuedEvents.Enqueue(raise);
			lock (this.subscriberRoot)
			{
				int run = this.subscriberRun;
				while (run == this.subscriberRun && this.queuedEvents.TryDequeue(out Action next))
				{
					next();
				}
			}
		}
	}
}
