using System;
using System.Collections.Concurrent;
using System.Linq;

namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Represents a repository for the <see cref="ITransferStatistics"/> objects.
	/// </summary>
	internal class StatisticsCalculator : IStatisticsCalculator
	{
		/// <summary>
		/// Statistics saved from earlier sets; their times and start time are merged into every new
		/// calculation.
		/// </summary>
		private readonly ConcurrentBag<ITransferStatistics> savedStatistics;

		/// <summary>
		/// Because total request bytes can be zero due to inaccurate traversal at job start the transfer rate must be calculated relative to the other job statistics.
		/// </summary>
		private long lastTotalTransferredBytes;

		private double lastTransferTimeSeconds;

		private readonly IStatisticsTotalsCalculator totalsCalculator;

		public StatisticsCalculator(IStatisticsTotalsCalculator totalsCalculator)
		{
			this.savedStatistics = new ConcurrentBag<ITransferStatistics>();
			this.totalsCalculator = totalsCalculator;
		}

		public int Count => this.savedStatistics.Count;

		/// <summary>
		/// Calculates the up-to-date statistic values.
		/// </summary>
		/// <param name="previousStatistics">
		/// The current statistics.
		/// </param>
		/// <returns>
		/// The <see cref="TransferStatistics"/>.
		/// </returns>
		public TransferStatistics Calculate(ITransferStatistics previousStatistics)
		{
			TransferStatistics statistics = new TransferStatistics(previousStatistics);

			IStatisticsTotals totals = this.totalsCalculator.Calculate();
			statistics.AssignTotals(totals);

			// Total time is the current set plus every saved set.
			statistics.TransferTimeSeconds = previousStatistics.TransferTimeSeconds
			                                 + this.savedStatistics.Sum(x => x.TransferTimeSeconds);
			// With directories the current start time is kept; otherwise the start comes from some
			// saved set, and a bag gives no order.
			statistics.StartTime = totals.HasDirectories
				                       ? previousStatistics.StartTime
				                       : (this.savedStatistics.FirstOrDefault() ?? previousStatistics).StartTime;
			statistics.Progress = this.CalculateProgress(statistics);
			statistics.AverageTransferRateMbps = TransferHelper.CalculateTransferRateMbps(
				statistics.TotalTransferredBytes,
				statistics.TransferTimeSeconds);
			statistics.TransferRateMbps = this.CalculateTransferRate(statistics);

			// Records the baseline for the next delta rate; Save resets it to zero.
			this.lastTransferTimeSeconds = statistics.TransferTimeSeconds;
			this.lastTotalTransferredBytes = statistics.TotalTransferredBytes;
			return statistics;
		}

		/// <summary>
		/// Saves statistics.
		/// </summary>
		/// <param name="statistics">
		/// The statistics to save.
		/// </param>
		public void Save(ITransferStatistics statistics)
		{
			this.savedStatistics.Add(statistics);

			// Reset these values when saving a new statistics set.
			this.lastTotalTransferredBytes = 0;
			// A new set restarts its byte and time counters, so the old baseline would give wrong
			// deltas.
			this.lastTransferTimeSeconds = 0;
		}

		/// <summary>
		/// Clears all saved statistics.
		/// </summary>
		public void Clear()
		{
			// A ConcurrentBag has no Clear on this framework, so items are taken one by one.
			while (!this.savedStatistics.IsEmpty)
			{
				this.savedStatistics.TryTake(out _);
			}
		}

		/// <summary>
		/// Calculates the overall transfer progress.
		/// </summary>
		/// <param name="statistics">
		/// The statistics.
		/// </param>
		/// <returns>
		/// The <see cref="double"/>.
		/// </returns>
		private double CalculateProgress(ITransferStatistics statistics)
		{
			if (statistics.TotalRequestBytes > 0)
			{
				// Byte-level progress is used when request bytes are known; otherwise it falls
				// back to file counts.
				return TransferHelper.CalculateByteLevelProgress(statistics.TotalRequestBytes, statistics.TotalTransferredBytes);
			}

			return TransferHelper.CalculateFileLevelProgress(
				statistics.TotalRequestFiles,
				statistics.TotalTransferredFiles,
				statistics.TotalFailedFiles);
		}

		private double CalculateTransferRate(ITransferStatistics copy)
		{
			// This computation uses the last calculate TotalTransferredBytes as the
			// starting value, and the current minus the last as the transferred bytes to
			// handle cases where TotalRequestBytes is zero.
			long transferredBytes = copy.TotalTransferredBytes - this.lastTotalTransferredBytes;
			// This holds elapsed seconds since the last calculation, not bytes.
			double transferBytes = copy.TransferTimeSeconds - this.lastTransferTimeSeconds;
			// Uses the rate since the last calculation, measured over the delta only. The first
			// call after a Save has no baseline and falls back to the average.
			if (this.lastTotalTransferredBytes > 0 && transferredBytes > 0 && transferBytes > 0)
			{
				return TransferHelper.CalculateTransferRateMbps(transferredBytes, transferBytes);
			}

			return copy.AverageTransferRateMbps;
		}
	}
}
