namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Represents a set of issue types. Every issue must be related
	/// to specific context such as <see cref="File"/>, <see cref="Job"/>, etc.
	/// </summary>
	[Flags]
	public enum IssueAttributes
	{
		/// <summary>
		/// None of attributes apply.
		/// </summary>
		None = 0,

		/// <summary>
		/// The error is related to a failed authentication.
		/// </summary>
		Authentication = 1 << 0,

		/// <summary>
		/// The error is related to a canceled request.
		/// </summary>
		Canceled = 1 << 1,

		/// <summary>
		/// The error is related to a missing directory.
		/// </summary>
		DirectoryNotFound = 1 << 2,

		/// <summary>
		/// The error is related to a failed request.
		/// </summary>
		Error = 1 << 3,

		/// <summary>
		/// The issue is related to <see cref="File"/>.
		/// </summary>
		File = 1 << 4,

		/// <summary>
		/// The error is related to a missing file.
		/// </summary>
		FileNotFound = 1 << 5,

		/// <summary>
		/// The error is related to an IO.
		/// </summary>
		Io = 1 << 6,

		/// <summary>
		/// The error is related to an issue that contains invalid characters.
		/// </summary>
		InvalidCharacters = 1 << 7,

		/// <summary>
		/// The error is related to an invalid path.
		/// </summary>
		InvalidPath = 1 << 8,

		/// <summary>
		/// The issue is related to a job.
		/// </summary>
		Job = 1 << 9,

		/// <summary>
		/// The issue is related to licensing, e.g. requests to
		/// stop working if license expiration date was in the past.
		/// </summary>
		Licensing = 1 << 10,

		/// <summary>
		/// The issue is related to an invalid path exceeding acceptable system limits.
		/// </summary>
		LongPath = 1 << 11,

		/// <summary>
		/// The issue is related to an overwrite intercepted.
		/// </summary>
		Overwrite = 1 << 12,

		/// <summary>
		/// The issue is related to missing read/write permissions.
		/// </summary>
		ReadWritePermissions = 1 << 13,

		/// <summary>
		/// The issue is related to the storage that was read or wrote on.
		/// </summary>
		StorageReadWrite = 1 << 14,

		/// <summary>
		/// The issue is related to the storage out of space.
		/// </summary>
		StorageOutOfSpace = 1 << 15,

		/// <summary>
		/// The issue is related to a timeout.
		/// </summary>
		Timeout = 1 << 16,

		/// <summary>
		/// The issue is related to a warning.
		/// </summary>
		Warning = 1 << 17,

		/// <summary>
		/// The issue is related to a file status containing Malware.
		/// </summary>
		Malware = 1 << 18,

		/// <summary>
		/// The issue does not go away on a retry.
		/// </summary>
		Permanent = 1 << 19,

		/// <summary>
		/// The issue may go away on a retry.
		/// </summary>
		Retry = 1 << 20,
	}
}
