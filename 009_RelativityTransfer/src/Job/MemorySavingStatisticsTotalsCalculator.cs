/*
 * Builds job totals when successful files have already been removed from the path repository. It
 * seeds the totals from the repository's running counters for those dropped files, then adds
 * whatever the paths still held in memory contribute.
 */
namespace Relativity.Transfer.Job
{
	/// <inheritdoc />
	/// <summary>
	/// Calculates <see cref="IStatisticsTotals" /> for analysis.
	/// </summary>
	internal class MemorySavingStatisticsTotalsCalculator : IStatisticsTotalsCalculator
	{
		private readonly IMemorySavingJobTransferPathRepository jobTransferPathRepository;

		private readonly ITransferLog log;

		public MemorySavingStatisticsTotalsCalculator(IMemorySavingJobTransferPathRepository jobTransferPathRepository, ITransferLog log)
		{
			this.jobTransferPathRepository = jobTransferPathRepository;
			this.log = log;
		}

		/// <inheritdoc />
		public IStatisticsTotals Calculate()
		{
			// Seeding with the counters makes dropped files count as both requested and
			// transferred; requested bytes use each file's declared size, transferred bytes its
			// BytesTransferred.
			StatisticsTotals totals = new StatisticsTotals
			{
				TotalRequestBytes = jobTransferPathRepository.SuccessfullyTransferredRequestedBytes,
				TotalRequestFiles = jobTransferPathRepository.SuccessfullyTransferredFiles,
				TotalTransferredBytes = jobTransferPathRepository.SuccessfullyTransferredBytes,
				TotalTransferredFiles = jobTransferPathRepository.SuccessfullyTransferredFiles
			};

			foreach (JobTransferPath path in jobTransferPathRepository.SelectAll())
			{
				if (!path.Path.PathAttributes.HasFlag(TransferPathAttributes.Directory))
				{
					totals.TotalRequestBytes += path.Path.Bytes;
					totals.TotalRequestFiles++;
				}

				totals.TotalTransferredBytes += path.BytesTransferred;

				if (path.Path.PathAttributes.HasFlag(TransferPathAttributes.Directory))
				{
					totals.TotalRequestDirectories++;
				}
				else
				{
					// There is no Successful case, because the repository's Upsert removes
					// successful files and adds them to the seed; a successful file still in
					// memory would add to request totals but not to TotalTransferredFiles.
					switch (path.Status)
					{
						case TransferPathStatus.Failed:
							totals.TotalFailedFiles++;
							break;
						case TransferPathStatus.Fatal:
							totals.TotalFatalErrors++;
							break;
						case TransferPathStatus.Skipped:
							totals.TotalSkippedFiles++;
							break;
						case TransferPathStatus.FileBlocked:
							totals.TotalFilesIdentifiedAsMalware++;
							break;
						case TransferPathStatus.FileNotFound:
							totals.TotalFilesNotFound++;
							break;
						case TransferPathStatus.PermissionsError:
							totals.TotalFilePermissionErrors++;
							break;
						case TransferPathStatus.BadPathError:
							totals.TotalBadPathErrors++;
							break;
					}
				}
			}

			// A negative sum is logged and clamped to 0, which makes StatisticsCalculator fall
			// back to file-level progress.
			if (totals.TotalRequestBytes < 0)
			{
				this.log.LogWarning("TotalRequestBytes value is negative (TotalRequestBytes={TotalRequestBytes}) and will be changed to 0.", totals.TotalRequestBytes);
				totals.TotalRequestBytes = 0;
			}

			return totals;
		}
	}
}
