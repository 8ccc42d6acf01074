namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// This guard is not thread-safe: the comparison and the update below take no lock. Concurrent
	/// callers could both pass the check against the same baseline.
	/// </summary>
	internal class TransferStatisticsPublisherGuard : ITransferStatisticsPublisherGuard
	{
		private ITransferStatistics lastPublishedStatistics;

		public TransferStatisticsPublisherGuard(ITransferStatistics statistics)
		{
			// The initial statistics act as the baseline, so the first candidate must already
			// match or exceed them.
			this.lastPublishedStatistics = statistics ?? throw new ArgumentNullException(nameof(statistics));
		}

		public bool CanPublish(ITransferStatistics statisticsToBePublished)
		{
			// We should filter out the most outdated statistics. Some statistics might be processed faster because of parallel processing on the nodes.
			// Using the progress to determine the order of sent statistics would filter out less valuable statistics since in the case of large file transfer we can wait
			// a long time to get an progress update. We should prefer getting more often newer statistics than the missing one faster (like IntegrationPoints requirements).
			// It means publish only the statistics that are newer than the last one. 
			// "Newness" is determined by increasing file transfer metrics: TotalRequestBytes, TotalRequestFiles, TotalTransferredBytes and TotalTransferredFiles
			var canPublish = statisticsToBePublished.TotalRequestBytes >= this.lastPublishedStatistics.TotalRequestBytes
			                 && statisticsToBePublished.TotalRequestFiles >= this.lastPublishedStatistics.TotalRequestFiles
			                 && statisticsToBePublished.TotalTransferredBytes >= this.lastPublishedStatistics.TotalTransferredBytes
			                 && statisticsToBePublished.TotalTransferredFiles >= this.lastPublishedStatistics.TotalTransferredFiles;
			if (canPublish)
			{
				// A candidate that ties on every metric still passes and becomes the new baseline.
				// Rejected candidates leave the baseline unchanged.
				this.lastPublishedStatistics = statisticsToBePublished;
			}

			return canPublish;
		}
	}
}
