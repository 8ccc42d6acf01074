namespace Relativity.Transfer.Aspera.EventListeners
{
	using System;
	using System.Threading;
	using global::Aspera.Transfer;
	using Relativity.Transfer.Aspera.Issues;
	using Relativity.Transfer.Aspera.Paths;
	using Relativity.Transfer.Paths;

	/// <summary>
	/// The base of the handlers of Aspera engine events: each handler takes one part of the events
	/// (sessions, files, statistics), and every handler is released from its start and stop waits by the
	/// session's start, stop and error events.
	/// </summary>
	internal abstract class ListenerHandlerBase : IAsperaEventHandler, IDisposable
	{
		private static readonly object SyncRoot = new object();
		private readonly ManualResetEvent startJobWaitHandle = new ManualResetEvent(false);
		private readonly ManualResetEvent stopJobWaitHandle = new ManualResetEvent(false);
		private TransferStatus status = TransferStatus.NotStarted;
		private bool disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="ListenerHandlerBase"/> class.
		/// </summary>
		/// <param name="request">The transfer request.</param>
		/// <param name="jobService">The job service holding the job's paths and statistics.</param>
		/// <param name="log">The transfer log.</param>
		/// <param name="configuration">The Aspera configuration.</param>
		protected ListenerHandlerBase(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
		{
			this.Request = request ?? throw new ArgumentNullException(nameof(request));
			this.JobService = jobService ?? throw new ArgumentNullException(nameof(jobService));
			this.Log = log ?? throw new ArgumentNullException(nameof(log));
			this.Configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
		}

		/// <summary>
		/// Gets or sets the action that registers the issues this handler raises with the transfer command.
		/// </summary>
		public Action<ITransferIssue> RegisterIssue { get; set; }

		protected AsperaClientConfiguration Configuration { get; }

		protected ITransferJobService JobService { get; }

		protected ITransferLog Log { get; }

		protected ITransferRequest Request { get; }

		protected TransferStatus Status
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

		/// <inheritdoc />
		public TransferStatus GetTransferStatus()
		{
			return this.Status;
		}

		/// <inheritdoc />
		public void HandleEvent(AsperaEvent asperaEvent)
		{
			if (asperaEvent == null)
			{
				throw new ArgumentNullException(nameof(asperaEvent));
			}

			try
			{
				this.OnHandleEvent(asperaEvent);
			}
			finally
			{
				switch (asperaEvent.TransferEvent)
				{
					case TransferEvent.Start:
						this.Signal(this.startJobWaitHandle);
						break;
					case TransferEvent.Stop:
					case TransferEvent.Error:
						// A session that fails before it starts releases the start wait too.
						this.Signal(this.startJobWaitHandle);
						this.Signal(this.stopJobWaitHandle);
						break;
				}
			}
		}

		/// <inheritdoc />
		public void WaitStartJob(CancellationToken token, TimeSpan timeout)
		{
			this.Wait(this.startJobWaitHandle, token, timeout, "start");
		}

		/// <inheritdoc />
		public void WaitStopJob(CancellationToken token, TimeSpan timeout)
		{
			this.Wait(this.stopJobWaitHandle, token, timeout, "stop");
		}

		/// <summary>
		/// Releases the wait handles.
		/// </summary>
		public void Dispose()
		{
			lock (SyncRoot)
			{
				if (this.disposed)
				{
					return;
				}

				this.disposed = true;
				this.startJobWaitHandle.Dispose();
				this.stopJobWaitHandle.Dispose();
			}
		}

		/// <summary>
		/// Handles the event's part that belongs to this handler.
		/// </summary>
		/// <param name="asperaEvent">The event.</param>
		protected abstract void OnHandleEvent(AsperaEvent asperaEvent);

		/// <summary>
		/// Gets the attribute of an issue that may still be retried: a warning until the job's last retry attempt, then an error.
		/// </summary>
		/// <returns>The issue attribute.</returns>
		protected IssueAttributes GetWarningErrorAttribute()
		{
			return this.JobService.Statistics.RetryAttempt < this.Configuration.MaxJobRetryAttempts ? IssueAttributes.Warning : IssueAttributes.Error;
		}

		/// <summary>
		/// Creates a builder of an issue from the engine's statistics.
		/// </summary>
		/// <returns>The issue builder.</returns>
		protected IAsperaTransferIssueBuilder CreateIssueBuilder()
		{
			return new AsperaTransferIssueBuilder(new RetryablePathStatusChecker(this.Configuration), new AsperaPathStatusResolver(this.Configuration));
		}

		/// <summary>
		/// Hands the issue to the transfer command.
		/// </summary>
		/// <param name="issue">The issue.</param>
		protected void RaiseIssue(ITransferIssue issue)
		{
			this.RegisterIssue(issue);
		}

		private void Signal(ManualResetEvent handle)
		{
			lock (SyncRoot)
			{
				if (!this.disposed)
				{
					handle.Set();
				}
			}
		}

		private void Wait(WaitHandle handle, CancellationToken token, TimeSpan timeout, string name)
		{
			this.Log.LogTransferInformation(this.Request, "Waiting for the Aspera {WaitName} job wait handle.", name);
			int index = WaitHandle.WaitAny(new[] { token.WaitHandle, handle }, timeout);
			if (index == WaitHandle.WaitTimeout)
			{
				throw new TimeoutException($"The Aspera job did not {name} within {timeout}.");
			}

			token.ThrowIfCancellationRequested();
			this.Log.LogTransferInformation(this.Request, "Received the Aspera {WaitName} job wait handle.", name);
		}
	}
}
