/*
 * The counts a job's statistics are built from, as IStatisticsTotalsCalculator.Calculate returns
 * them. Request, skip, transfer and error counts are all longs, so byte totals above int's range
 * fit.
 */
namespace Relativity.Transfer.Job
{
	/// <summary>
	/// The totals a job's statistics are built from.
	/// </summary>
	internal interface IStatisticsTotals
	{
		long TotalRequestBytes { get; }

		long TotalRequestFiles { get; }

		long TotalRequestDirectories { get; }

		long TotalSkippedFiles { get; }

		long TotalTransferredBytes { get; }

		long TotalTransferredFiles { get; }

		long TotalFilesNotFound { get; }

		long TotalFilePermissionErrors { get; }

		long TotalBadPathErrors { get; }

		long TotalFailedFiles { get; }

		long TotalFilesIdentifiedAsMalware { get; }

		long TotalFatalErrors { get; }

		bool HasDirectories { get; }
	}
}
