/*
 * Estimates remaining transfer time from a rolling average of recent transfer rate samples, capped
 * at StatisticsMaxSamples, applied to the bytes still to send.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Represents transfer remaining time calculator.
	/// </summary>
	internal class RemainingTimeCalculator
	{
		private readonly IGlobalSettings globalSettings;
		private readonly ConcurrentQueue<double> _transferRateMbpsSnapshots = new ConcurrentQueue<double>();

		public RemainingTimeCalculator(IGlobalSettings globalSettings) => this.globalSettings = globalSettings;

		public TimeSpan Calculate(ITransferStatistics statistics)
		{
			//Average of the transfer rates across the statistics sample set.
			Enqueue(statistics);
			// The sample is recorded before this check, so snapshots taken while nothing can be
			// estimated still count in later averages.
			bool willCalculate = statistics.TransferTimeSeconds > 0 && statistics.TotalRequestBytes > 0 && statistics.TotalTransferredBytes > 0;
			if (!willCalculate)
			{
				return TimeSpan.Zero;
			}

			double averageTransferRateMbps = _transferRateMbpsSnapshots.Average();
			double transferRateBps = ConvertMbpsToBps(averageTransferRateMbps);

			double transferRequestBytesRemaining = statistics.TotalRequestBytes - statistics.TotalTransferredBytes;
			if (transferRateBps > 0)
			{
				// Example: an 8 Mbps average gives 8 / 8 × 1,048,576 = 1,048,576 B/s, so
				// 10,485,760 remaining bytes yields 10 seconds.
				double secondsAtCurrentRate = Math.Round(transferRequestBytesRemaining / transferRateBps);
				return TimeSpan.FromSeconds(secondsAtCurrentRate);
			}

			return TimeSpan.Zero;
		}

		public void Clear()
		{
			while (!_transferRateMbpsSnapshots.IsEmpty)
			{
				_transferRateMbpsSnapshots.TryDequeue(out double _);
			}
		}

		private static double ConvertMbpsToBps(double transferRateMbps)
		{
			double bytesPerMegabit = 1.048576e+6;
			double bitsToBytes = 1.0 / 8.0;
			return ((transferRateMbps * bitsToBytes) * bytesPerMegabit);
		}

		private void Enqueue(ITransferStatistics statistics)
		{
			int sampleLimit = globalSettings.StatisticsMaxSamples;
			// Dropping the oldest sample once the limit is reached keeps the queue at the limit,
			// making the average a sliding window.
			if (_transferRateMbpsSnapshots.Count == sampleLimit)
			{
				_transferRateMbpsSnapshots.TryDequeue(out double _);
			}

			_transferRateMbpsSnapshots.Enqueue(statistics.TransferRateMbps);
		}
	}
}
