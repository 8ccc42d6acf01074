using System;
using System.Collections.Generic;

namespace Relativity.Transfer
{
	/// <summary>
	/// Holds metrics on how a transfer performed and emits information about a resulting connector.
	/// </summary>
	public interface ITransferResult
	{
		/// <summary>
		/// Gets the transfer client configuration.
		/// </summary>
		ClientConfiguration Configuration { get; }

		/// <summary>
		/// Gets the elapsed transfer time.
		/// </summary>
		TimeSpan Elapsed { get; }

		/// <summary>
		/// Gets the date/time by which the transfer job ended.
		/// </summary>
		DateTime? EndTime { get; }

		/// <summary>
		/// Gets the collection of transfer issues.
		/// </summary>
		IReadOnlyList<ITransferIssue> Issues { get; }

		/// <summary>
		/// Gets the applied transfer minimum data rate in Mbps.
		/// </summary>
		int MinDataRateMbps { get; }

		/// <summary>
		/// Gets the transfer request that this result was generated for.
		/// </summary>
		ITransferRequest Request { get; }

		/// <summary>
		/// Gets the retries number.
		/// </summary>
		int RetryCount { get; }

		/// <summary>
		/// Gets the date/time by which the transfer job started (UTC time).
		/// </summary>
		DateTime? StartTime { get; }

		/// <summary>
		/// Gets the collection of transfer job statistics.
		/// </summary>
		IReadOnlyList<ITransferStatistics> Statistics { get; }

		/// <summary>
		/// Gets the calculated transfer job status.
		/// </summary>
		TransferStatus Status { get; }

		/// <summary>
		/// Gets the applied transfer target data rate in Mbps.
		/// </summary>
		int TargetDataRateMbps { get; }

		/// <summary>
		/// Gets the total number of transfer attempts.
		/// </summary>
		int Attempts { get; }

		/// <summary>
		/// Gets the total transfer file requested in each of the transfer attempts.
		/// </summary>
		List<long> TotalRequestedFilesPerAttempt { get; }

		/// <summary>
		/// Gets the total transfer bytes requested in each of the transfer attempts.
		/// It mimics the list of requested files per attempt.
		/// </summary>
		List<long> TotalRequestedBytesPerAttempt { get; }

		/// <summary>
		/// Gets the total bad path errors.
		/// </summary>
		long TotalBadPathErrors { get; }

		/// <summary>
		/// Gets the total failed files.
		/// </summary>
		long TotalFailedFiles { get; }

		/// <summary>
		/// Gets the total fatal errors.
		/// </summary>
		long TotalFatalErrors { get; }

		/// <summary>
		/// Gets the total files not found.
		/// </summary>
		long TotalFilesNotFound { get; }

		/// <summary>
		/// Gets the total file permission errors.
		/// </summary>
		long TotalFilePermissionErrors { get; }

		/// <summary>
		/// Gets the total skipped files.
		/// </summary>
		long TotalSkippedFiles { get; }

		/// <summary>
		/// Gets the total transfered bytes.
		/// </summary>
		long TotalTransferredBytes { get; }

		/// <summary>
		/// Gets the total transfered files.
		/// </summary>
		long TotalTransferredFiles { get; }

		/// <summary>
		/// Gets the transfer error if transfer job was aborted.
		/// </summary>
		ITransferIssue TransferError { get; }

		/// <summary>
		/// Gets the average transfer rate in Mbps.
		/// </summary>
		double TransferRateMbps { get; }
	}
}
