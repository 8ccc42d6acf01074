/*
 * Computes job totals by scanning every path currently in the repository, counting transferred
 * files itself through the Successful case rather than from external counters.
 */
namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Calculates <see cref="IStatisticsTotals"/> for analysis.
	/// </summary>
	internal class StatisticsTotalsCalculator : IStatisticsTotalsCalculator
	{
		private readonly IJobTransferPathRepository jobTransferPathRepository;

		private readonly ITransferLog log;

		public StatisticsTotalsCalculator(IJobTransferPathRepository jobTransferPathRepository, ITransferLog log)
		{
			this.jobTransferPathRepository = jobTransferPathRepository;
			this.log = log;
		}

		/// <inheritdoc />
		public IStatisticsTotals Calculate()
		{
			StatisticsTotals totals = new StatisticsTotals();

			// Example: files of 100 and 200 bytes, one Successful with 100 transferred and one
			// Failed with 50, give 300 request bytes, 150 transferred bytes, one transferred and
			// one failed file.
			foreach (JobTransferPath path in this.jobTransferPathRepository.SelectAll())
			{
				// Directories add nothing to request bytes or files and are counted as directories
				// below, but their BytesTransferred still enters the transferred total.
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
					// Statuses not listed, such as None, leave the file counted only in the
					// request totals.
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
						case TransferPathStatus.Successful:
							totals.TotalTransferredFiles++;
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
			
			// Negative totals are logged and reset to 0; with 0 request bytes,
			// StatisticsCalculator reports file-level rather than byte-level progress.
			if(totals.TotalRequestBytes < 0)
			{
				this.log.LogWarning("TotalRequestBytes value is negative (TotalRequestBytes={TotalRequestBytes}) and will be changed to 0.", totals.TotalRequestBytes);
				totals.TotalRequestBytes = 0;
			}

			return totals;
		}
	}
}
