namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Represents a job that defines the transfer unit of work.
	/// </summary>
	public interface ITransferJob : IDisposable
	{
		/// <summary>
		/// Gets the value from last execution of <see cref="ITransferJob.ChangeDataRateAsync(int, int, CancellationToken)"/> of what the minimum data rate
		/// was validated and changed to.
		/// </summary>
		int ChangedMinDataRateMbps { get; }

		/// <summary>
		/// Gets the value from last execution of <see cref="ITransferJob.ChangeDataRateAsync(int, int, CancellationToken)"/> of what the target data rate
		/// was validated and changed to.
		/// </summary>
		int ChangedTargetDataRateMbps { get; }

		/// <summary>
		/// Gets the client configuration describing maintained behavior of the transfer.
		/// </summary>
		ClientConfiguration Configuration { get; }

		/// <summary>
		/// Gets a value indicating whether data rate change is supported by the transfer.
		/// </summary>
		bool IsDataRateChangeSupported { get; }

		/// <summary>
		/// Gets the job service that describes the internal concretization of how transfer behaves.
		/// </summary>
		ITransferJobService JobService { get; }

		/// <summary>
		/// Gets the request <see cref="ITransferRequest"/> describing the job.
		/// </summary>
		ITransferRequest Request { get; }

		/// <summary>
		/// Gets the period of time the job should wait before each retry attempt for failed paths.
		/// </summary>
		TimeSpan RetryWaitPeriod { get; }

		/// <summary>
		/// Gets the latest job status.
		/// </summary>
		TransferJobStatus Status { get; }

		/// <summary>
		/// Adds a batch of paths to be transfered.
		/// </summary>
		/// <param name="batch">
		/// The batch instance.
		/// </param>
		/// <returns>
		/// An awaitable task.
		/// </returns>
		/// <remarks>
		/// The batch paths always overwrite any existing ones.
		/// </remarks>
		Task AddPathsAsync(SerializedBatch batch);

		/// <summary>
		/// Adds a batch of paths to be transfered.
		/// </summary>
		/// <param name="batch">
		/// The batch instance.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task.
		/// </returns>
		/// <remarks>
		/// The batch paths always overwrite any existing ones.
		/// </remarks>
		Task AddPathsAsync(SerializedBatch batch, CancellationToken token);

		/// <summary>
		/// Adds a path to be transfered.
		/// </summary>
		/// <param name="path">
		/// The path to add.
		/// </param>
		void AddPath(TransferPath path);

		/// <summary>
		/// Adds a path to be transfered.
		/// </summary>
		/// <param name="path">
		/// The path to add.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		void AddPath(TransferPath path, CancellationToken token);

		/// <summary>
		/// Adds a collection of paths to be transfered.
		/// </summary>
		/// <param name="paths">
		/// The paths to add.
		/// </param>
		void AddPaths(IEnumerable<TransferPath> paths);

		/// <summary>
		/// Adds a collection of paths to be transfered.
		/// </summary>
		/// <param name="paths">
		/// The paths to add.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		void AddPaths(IEnumerable<TransferPath> paths, CancellationToken token);

		/// <summary>
		/// Adds a collection of paths to be transfered.
		/// </summary>
		/// <param name="paths">
		/// The paths to add.
		/// </param>
		/// <returns>
		/// An awaitable task.
		/// </returns>
		Task AddPathsAsync(IEnumerable<TransferPath> paths);

		/// <summary>
		/// Asynchronously adds a collection of paths to be transfered.
		/// </summary>
		/// <param name="paths">
		/// The paths to add.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task.
		/// </returns>
		Task AddPathsAsync(
			IEnumerable<TransferPath> paths,
			CancellationToken token)
			;

		/// <summary>
		/// Changes the data rate of the transfer.
		/// </summary>
		/// <returns>
		/// The currently applied target rate.
		/// </returns>
		int ChangeDataRate(int minRateMbps, int targetRateMbps);

		/// <summary>
		/// Changes the data rate of the transfer.
		/// </summary>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// The currently applied target rate.
		/// </returns>
		int ChangeDataRate(int minRateMbps, int targetRateMbps, CancellationToken token);

		/// <summary>
		/// Asynchronously changes the data rate of the transfer.
		/// </summary>
		/// <returns>
		/// An awaitable task with the currently applied target rate.
		/// </returns>
		Task<int> ChangeDataRateAsync(int minRateMbps, int targetRateMbps);

		/// <summary>
		/// Asynchronously changes the data rate of the transfer.
		/// </summary>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task with the currently applied target rate.
		/// </returns>
		Task<int> ChangeDataRateAsync(int minRateMbps, int targetRateMbps, CancellationToken token);

		/// <summary>
		/// Completes the transfer job either when all transfer resources are exhausted or <see cref="ClientConfiguration.ClientTimeout"/> has elapsed.
		/// </summary>
		/// <returns>
		/// An awaitable task with <see cref="ITransferResult"/> describing transfer statistics and other useful information.
		/// </returns>
		/// <exception cref="TimeoutException">
		/// Raised when <see cref="ClientConfiguration.ClientTimeout"/> is greater than 0.
		/// </exception>
		Task<ITransferResult> CompleteAsync();

		/// <summary>
		/// Completes the transfer job either when all transfer resources are exhausted or <see cref="ClientConfiguration.ClientTimeout"/> has elapsed.
		/// </summary>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="ITransferResult"/> describing transfer statistics and other useful information.
		/// </returns>
		/// <exception cref="OperationCanceledException">
		/// Transfer job completion was canceled.
		/// </exception>
		/// <exception cref="TimeoutException">
		/// Raised when <see cref="ClientConfiguration.ClientTimeout"/> is greater than 0.
		/// </exception>
		Task<ITransferResult> CompleteAsync(CancellationToken token);

		/// <summary>
		/// Completes the transfer job either when all transfer resources are exhausted or given <paramref name="timeout"/> has elapsed.
		/// In case of timeout this method returns with <see cref="TransferStatus.Canceled"/> inside the result object.
		/// </summary>
		/// <param name="timeout">
		/// The time to wait for transfer job completion.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="ITransferResult"/> describing transfer statistics and other useful information.
		/// </returns>
		Task<ITransferResult> CompleteAsync(TimeSpan timeout);

		/// <summary>
		/// Completes the transfer job either when all transfer resources are exhausted or given <paramref name="timeout"/> has elapsed.
		/// In case of timeout this method returns with <see cref="TransferStatus.Canceled"/> inside the result object.
		/// </summary>
		/// <param name="timeout">
		/// The time to wait for transfer job completion.
		/// </param>
		/// <param name="token">
		/// The token to monitor for cancellation requests.
		/// </param>
		/// <returns>
		/// An awaitable task with <see cref="ITransferResult"/> describing transfer statistics and other useful information.
		/// </returns>
		/// <exception cref="OperationCanceledException">
		/// Transfer job completion was canceled.
		/// </exception>
		Task<ITransferResult> CompleteAsync(TimeSpan timeout, CancellationToken token);

		/// <summary>
		/// Validates the input path for file-system safety.
		/// </summary>
		/// <param name="path">
		/// The transfer path to be validated.
		/// </param>
		PathValidationResult ValidatePath(TransferPath path);
	}
}
