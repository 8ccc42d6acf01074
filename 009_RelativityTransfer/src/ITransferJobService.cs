namespace Relativity.Transfer
{
	using System.Collections.Generic;

	/// <summary>
	/// Encapsulates a class that holds status and errors for a transfer job.
	/// </summary>
	public interface ITransferJobService
	{
		/// <summary>
		/// Gets a collection of issues that may have occured during the transfer job.
		/// </summary>
		IReadOnlyCollection<ITransferIssue> Issues { get; }

		/// <summary>
		/// Gets the collection of transfer paths used by transfer clients.
		/// </summary>
		long JobTransferPathCount { get; }

		/// <summary>
		/// Gets the collection of transfer paths used by transfer requests.
		/// </summary>
		long RequestTransferPathCount { get; }

		/// <summary>
		/// Gets the collection of job statistics.
		/// </summary>
		TransferStatistics Statistics { get; }

		/// <summary>
		/// Calculates the transfer job statistics.
		/// </summary>
		/// <returns>
		/// The transfer job statistics.
		/// </returns>
		ITransferStatistics CalculateStatistics();

		/// <summary>
		/// Calculates the transfer job status.
		/// </summary>
		/// <returns>
		/// The transfer job status.
		/// </returns>
		TransferStatus CalculateTransferStatus();

		/// <summary>
		/// Performs a cleanup of local state.
		/// </summary>
		void Clear();

		/// <summary>
		/// Performs cleanup of local transfer issues.
		/// </summary>
		void ClearTransferIssueList();

		/// <summary>
		/// Gets a job transfer path by a given transfer path.
		/// </summary>
		/// <param name="path">
		/// The transfer path.
		/// </param>
		/// <returns>
		/// The retrieved job transfer path.
		/// </returns>
		JobTransferPath GetJobTransferPath(TransferPath path);

		/// <summary>
		/// Gets a job transfer path by a given transfer path.
		/// </summary>
		/// <param name="path">
		/// The transfer path.
		/// </param>
		/// <returns>
		/// The retrieved job transfer path.
		/// </returns>
		JobTransferPath GetJobTransferPath(string path);

		/// <summary>
		/// Gets job transfer paths.
		/// </summary>
		/// <returns>
		/// The job transfer paths.
		/// </returns>
		IReadOnlyCollection<JobTransferPath> GetJobTransferPaths();

		/// <summary>
		/// Gets retryable job transfer paths.
		/// </summary>
		/// <returns>
		/// The retryable job transfer paths.
		/// </returns>
		IReadOnlyCollection<TransferPath> GetRetryableRequestTransferPaths();

		/// <summary>
		/// Gets a request transfer path by a give transfer path.
		/// </summary>
		/// <param name="path">
		/// The transfer path.
		/// </param>
		/// <returns>
		/// The retrieved request transfer path.
		/// </returns>
		TransferPath GetRequestTransferPath(string path);

		/// <summary>
		/// Gets request transfer paths.
		/// </summary>
		/// <returns>
		/// The request transfer paths.
		/// </returns>
		IReadOnlyCollection<TransferPath> GetRequestTransferPaths();

		/// <summary>
		/// Increments the retry attempt number by one.
		/// </summary>
		void IncrementRetryAttempt();

		/// <summary>
		/// Gets a value indicating whether the supplied <paramref name="status"/> is a terminal one and no further
		/// updates should be made.
		/// </summary>
		/// <param name="status">
		/// The status to be checked against terminal statuses.
		/// </param>
		/// <returns>
		/// Value <c>true</c> means the status is final and instrumented transfer path will not change.
		/// Otherwise, if none of terminal state machine transitions are detected <c>false</c> will be returned.
		/// </returns>
		bool IsCompleted(TransferPathStatus status);

		/// <summary>
		/// Gets a value indicating whether the supplied <paramref name="status"/> is a re-tryable terminal one
		/// and the transfer path should be re-attempted.
		/// </summary>
		/// <param name="status">
		/// The status to be checked against re-tryable terminal statuses.
		/// </param>
		/// <returns>
		/// Value <c>true</c> means the status is a transient failure and instrumented transfer path should be re-attempted.
		/// <c>False</c> indicates a permanent failure and instrumented transfer path should not be re-attempted.
		/// </returns>
		bool IsRetrayable(TransferPathStatus status);

		/// <summary>
		/// Publishes transfer statistics.
		/// </summary>
		/// <param name="force">
		/// Determines whether the source application should forcefully accept the statistics.
		/// </param>
		void PublishStatistics(bool force);

		/// <summary>
		/// Registers a transfer issue.
		/// </summary>
		/// <param name="issue">
		/// The transfer issue.
		/// </param>
		void RegisterIssue(ITransferIssue issue);

		/// <summary>
		/// Removes retryable transfer paths.
		/// </summary>
		/// <param name="paths">
		/// The collection of transfer paths.
		/// </param>
		void RemoveRetryableTransferPaths(IEnumerable<TransferPath> paths);

		/// <summary>
		/// Resets the retry attempt.
		/// </summary>
		void ResetRetryAttempt();

		/// <summary>
		/// Saves the transfer path.
		/// </summary>
		/// <param name="path">
		/// The transfer path to save.
		/// </param>
		void Save(JobTransferPath path);

		/// <summary>
		/// Saves the transfer path.
		/// </summary>
		/// <param name="path">
		/// The transfer path to save.
		/// </param>
		/// <returns>
		/// The saved job transfer path.
		/// </returns>
		JobTransferPath Save(TransferPath path);

		/// <summary>
		/// Saves the transfer path.
		/// </summary>
		/// <param name="path">
		/// The transfer path to save.
		/// </param>
		/// <returns>
		/// The saved job transfer path.
		/// </returns>
		JobTransferPath Save(string path);

		/// <summary>
		/// Saves transfer statistics.
		/// </summary>
		void SaveStatistics();
	}
}
