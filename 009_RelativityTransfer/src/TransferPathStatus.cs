namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a list of statuses used in transfer paths as state machine.
	/// </summary>
	public enum TransferPathStatus
	{
		/// <summary>
		/// The transfer path has not yet been updated by the driver.
		/// </summary>
		None,

		/// <summary>
		/// The transfer path request failed (either due to general processing issues or file-system issues such as file(s) locked, sharing violation, etc).
		/// </summary>
		Failed,

		/// <summary>
		/// The transfer path request failed (fatally).
		/// </summary>
		Fatal,

		/// <summary>
		/// The transfer path request was cancelled.
		/// </summary>
		Canceled,

		/// <summary>
		/// The transfer path request was skipped.
		/// </summary>
		Skipped,

		/// <summary>
		/// The transfer path request has started.
		/// </summary>
		Started,

		/// <summary>
		/// The transfer path request successfully completed.
		/// </summary>
		Successful,

		/// <summary>
		/// The transfer path request file was not found.
		/// </summary>
		FileNotFound,

		/// <summary>
		/// The transfer path request has failed due to invalid storage access.
		/// </summary>
		PermissionsError,

		/// <summary>
		/// The transfer path request has failed due to bad transfer path.
		/// </summary>
		BadPathError,

		/// <summary>
		/// The transfer path request has failed because the file is blocked from being transfered before.
		/// </summary>
		FileBlocked,

		/// <summary>
		/// The path is being transferred.
		/// </summary>
		Transferring,
	}
}
