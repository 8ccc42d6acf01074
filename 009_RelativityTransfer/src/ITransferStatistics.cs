namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Encapsulates transfer job statistics.
	/// </summary>
	public interface ITransferStatistics
	{
		/// <summary>
		/// Gets the average transfer rate in Mbps.
		/// </summary>
		double AverageTransferRateMbps { get; }

		/// <summary>
		/// Gets the date/time by which the job statistics ended (UTC time).
		/// </summary>
		DateTime? EndTime { get; }

		/// <summary>
		/// Gets the unique identifier of the statistics.
		/// </summary>
		Guid Id { get; }

		/// <summary>
		/// Gets a value indicating whether the job has ended with an error.
		/// </summary>
		bool JobError { get; }

		/// <summary>
		/// Gets the error code associated with the error.
		/// </summary>
		long JobErrorCode { get; }

		/// <summary>
		/// Gets the error message associated with the error.
		/// </summary>
		string JobErrorMessage { get; }

		/// <summary>
		/// Gets and sets the ordering for statistics.
		/// </summary>
		int Order { get; set; }

		/// <summary>
		/// Gets the date and time by which the precalc step has ended (UTC time).
		/// </summary>
		DateTime? PreCalcEndTime { get; }

		/// <summary>
		/// Gets the date and time by which the precalc step has started (UTC time).
		/// </summary>
		DateTime? PreCalcStartTime { get; }

		/// <summary>
		/// Gets the progress (denoting the percentage at which the transfer was made).
		/// </summary>
		double Progress { get; }

		/// <summary>
		/// Gets the approximate remaining transfer time.
		/// </summary>
		TimeSpan RemainingTime { get; }

		/// <summary>
		/// Gets the transfer request.
		/// </summary>
		ITransferRequest Request { get; }

		/// <summary>
		/// Gets the retry attempt number.
		/// If none then the value is 0.
		/// </summary>
		int RetryAttempt { get; }

		/// <summary>
		/// Gets the date/time by which the job statistic started (UTC time).
		/// </summary>
		DateTime? StartTime { get; }

		/// <summary>
		/// Gets the total bad path errors.
		/// </summary>
		long TotalBadPathErrors { get; }

		/// <summary>
		/// Gets the total failed files.
		/// </summary>
		long TotalFailedFiles { get; }

		/// <summary>
		/// Gets the total files not found.
		/// </summary>
		long TotalFilesNotFound { get; }

		/// <summary>
		/// Gets the total fatal errors.
		/// </summary>
		long TotalFatalErrors { get; }

		/// <summary>
		/// Gets the total transfer paths failed to be facilitated due to file permissions errors.
		/// </summary>
		long TotalFilePermissionsErrors { get; }

		/// <summary>
		/// Gets the total files blocked due to the Malware.
		/// </summary>
		long TotalFilesIdentifiedAsMalware { get; }

		/// <summary>
		/// Gets the total requested bytes that were attempted to be transferred.
		/// </summary>
		long TotalRequestBytes { get; }

		/// <summary>
		/// Gets the total number of requested files.
		/// </summary>
		long TotalRequestFiles { get; }

		/// <summary>
		/// Gets the total skipped files.
		/// </summary>
		long TotalSkippedFiles { get; }

		/// <summary>
		/// Gets the total bytes successfuly tansferred.
		/// </summary>
		long TotalTransferredBytes { get; }

		/// <summary>
		/// Gets the total files successfuly transferred.
		/// </summary>
		long TotalTransferredFiles { get; }

		/// <summary>
		/// Gets the transfer rate in Mbps.
		/// </summary>
		double TransferRateMbps { get; }

		/// <summary>
		/// Gets the total time in seconds that has elapsed from the last <see cref="ITransferJobService.ResetRetryAttempt"/> call.
		/// </summary>
		double TransferTimeSeconds { get; }

		/// <summary>
		/// Deeply copies this object.
		/// </summary>
		/// <returns>
		/// The copy of this object.
		/// </returns>
		/// <exception cref="System.InvalidOperationException">
		/// Unable to clone statistics object.
		/// </exception>
		ITransferStatistics DeepCopy();
	}
}
