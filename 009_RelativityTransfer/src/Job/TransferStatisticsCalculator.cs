namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Adds one to a counter for each failing status. Successful and other unlisted statuses change
	/// nothing.
	/// </summary>
	internal class TransferStatisticsCalculator : ITransferStatisticsCalculator
	{
		/// <summary>
		/// Updates the <see cref="TransferStatistics"/> object related to the current path.
		/// </summary>
		/// <param name="statistics">
		/// The statistics.
		/// </param>
		/// <param name="pathStatus">
		/// The transfer path status.
		/// </param>
		public void Update(TransferStatistics statistics, TransferPathStatus pathStatus)
		{
			switch (pathStatus)
			{
				case TransferPathStatus.Skipped:
					++statistics.TotalSkippedFiles;
					break;
				// A status of None is counted as a file not found.
				case TransferPathStatus.None:
					++statistics.TotalFilesNotFound;
					break;
				case TransferPathStatus.Failed:
					++statistics.TotalFailedFiles;
					break;
				case TransferPathStatus.Fatal:
					++statistics.TotalFatalErrors;
					break;
				case TransferPathStatus.FileBlocked:
					++statistics.TotalFilesIdentifiedAsMalware;
					break;
				case TransferPathStatus.FileNotFound:
					++statistics.TotalFilesNotFound;
					break;
				case TransferPathStatus.PermissionsError:
					++statistics.TotalFilePermissionsErrors;
					break;
				case TransferPathStatus.BadPathError:
					++statistics.TotalBadPathErrors;
					break;
			}
		}
	}
}
