namespace Relativity.Transfer
{
	/// <summary>
	/// Represents the status of a transfer job.
	/// </summary>
	public enum TransferJobStatus
	{
		/// <summary>
		/// The transfer job has not yet started.
		/// </summary>
		NotStarted = 0,

		/// <summary>
		/// The transfer job has been created but not yet run.
		/// </summary>
		Created = 1,

		/// <summary>
		/// The transfer job is running.
		/// </summary>
		Running = 2,

		/// <summary>
		/// The transfer job has completed and the backing connector is retrying.
		/// </summary>
		RetryPending = 3,

		/// <summary>
		/// The transfer job is retrying.
		/// </summary>
		Retrying = 4,

		/// <summary>
		/// The transfer job finished and returned a positive status.
		/// </summary>
		Successful = 5,

		/// <summary>
		/// The transfer job finished and returned a negative status.
		/// </summary>
		Failed = 6,

		/// <summary>
		/// The transfer job aborted due to a fatal exception.
		/// </summary>
		Fatal = 7,

		/// <summary>
		/// The transfer has been canceled before it could finish running.
		/// </summary>
		Canceled = 8,

		/// <summary>
		/// The execution of the transfer job completed with warnings.
		/// </summary>
		CompletedWithWarnings = 9
	}
}
