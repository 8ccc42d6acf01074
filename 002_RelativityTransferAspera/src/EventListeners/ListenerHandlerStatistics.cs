namespace Relativity.Transfer.Aspera.EventListeners
{
	using global::Aspera.Transfer;

	/// <summary>
	/// Handles the session statistics carried by every event: the session's counters are kept in an
	/// <see cref="AsperaSessionStatistics"/>, its transfer time goes into the job statistics, and the job
	/// statistics are published (always at the session's end).
	/// </summary>
	internal class ListenerHandlerStatistics : ListenerHandlerBase
	{
		private readonly AsperaSessionStatistics sessionStatistics = new AsperaSessionStatistics();
		private readonly double transferTimeSeconds;

		public ListenerHandlerStatistics(ITransferRequest request, ITransferJobService jobService, ITransferLog log, AsperaClientConfiguration configuration)
			: base(request, jobService, log, configuration)
		{
			this.sessionStatistics.Clear();
			this.sessionStatistics.PreCalcJobEnabled = configuration.PreCalculateJobSize;
			if (!configuration.PreCalculateJobSize)
			{
				this.sessionStatistics.TotalRequestFiles = jobService.RequestTransferPathCount;
			}

			// A retry's session adds its time to the time of the sessions before it.
			this.transferTimeSeconds = jobService.Statistics.TransferTimeSeconds;
		}

		/// <inheritdoc />
		protected override void OnHandleEvent(AsperaEvent asperaEvent)
		{
			this.sessionStatistics.Update(asperaEvent.TransferEvent, asperaEvent.SessionStats);
			if (!this.sessionStatistics.PreCalcCompleted)
			{
				return;
			}

			this.JobService.Statistics.TransferTimeSeconds = this.transferTimeSeconds + this.sessionStatistics.TotalTransferTimeSeconds;
			bool end = asperaEvent.TransferEvent == TransferEvent.Stop || asperaEvent.TransferEvent == TransferEvent.Error;
			this.JobService.PublishStatistics(end);
		}
	}
}
