namespace Relativity.Transfer.Dto
{
	/// <summary>
	/// Describes errors returned by the Aspera SDK when it fails to recover from real issues.
	/// </summary>
	public enum FileShareOperationErrorCode
	{
		/// <summary>
		/// Unknown operation error.
		/// </summary>
		Unknown = 0,

		/// <summary>
		/// No source paths were provided for the operation.
		/// </summary>
		NoSourcePaths = 1,

		/// <summary>
		/// Path does not exist.
		/// </summary>
		PathDoesNotExist = 2,

		/// <summary>
		/// Not enough space on disk. There are many input paths to be transferred.
		/// </summary>
		NotEnoughSpaceOnDisk = 3,

		/// <summary>
		/// Invalid path.
		/// </summary>
		InvalidPath = 4,

		/// <summary>
		/// Item in path is not a directory.
		/// </summary>
		PathIsNotDirectory = 5,

		/// <summary>
		/// Invalid item name.
		/// </summary>
		InvalidName = 6,

		/// <summary>
		/// Path already exists.
		/// </summary>
		PathAlreadyExists = 7,

		/// <summary>
		/// Access to target path is denied.
		/// </summary>
		AccessDenied = 8,

		/// <summary>
		/// Path is not found.
		/// </summary>
		PathNotFound = 9,

		/// <summary>
		/// Specified page number is not valid.
		/// </summary>
		InvalidPageNumber = 10,

		/// <summary>
		/// Specified page size number is not valid.
		/// </summary>
		InvalidPageSizeNumber = 11,

		/// <summary>
		/// Specified directory is not empty.
		/// </summary>
		DirectoryNotEmpty = 12,

		/// <summary>
		/// Query items limit is exceeded.
		/// </summary>
		QueryItemsLimitExceeded = 13,

		/// <summary>
		/// Host is disabled.
		/// </summary>
		HostDisabled = 14,

		/// <summary>
		/// Host breakdown occurred.
		/// </summary>
		HostBreakDown = 15,

		/// <summary>
		/// Specified operation is not found.
		/// </summary>
		OperationNotFound = 16,

		/// <summary>
		/// The name provided is already being used.
		/// </summary>
		NameDuplicated = 17,

		/// <summary>
		/// The specified path could not be processed because the system could not locate the directory.
		/// </summary>
		DirectoryMissingDuringProcessing = 18,

		/// <summary>
		/// A system exception has prevented the path from being processed.
		/// </summary>
		FailedToProcessItem = 19
	}

	/// <summary>
	/// Describes the state of a <see cref="FileShareOperationInfo"/>.
	/// </summary>
	public enum FileShareOperationState
	{
		/// <summary>
		/// Just created.
		/// </summary>
		New = 0,

		/// <summary>
		/// Transfer statistics are being computed.
		/// </summary>
		Calculating = 1,

		/// <summary>
		/// Transfer is in progress.
		/// </summary>
		InProgress = 2,

		/// <summary>
		/// Transfer was canceled.
		/// </summary>
		Canceled = 3,

		/// <summary>
		/// Transfer failed.
		/// </summary>
		Failed = 4,

		/// <summary>
		/// Transfer has finished.
		/// </summary>
		Finished = 5,

		/// <summary>
		/// Transfer has finished with errors.
		/// </summary>
		FinishedWithErrors = 6,

		/// <summary>
		/// State is unknown, typically due to a service failure.
		/// </summary>
		Indeterminate = 7,

		/// <summary>
		/// Transfer is pending.
		/// </summary>
		Pending = 8,

		/// <summary>
		/// Transfer was deleted.
		/// </summary>
		Deleted = 9
	}
}
