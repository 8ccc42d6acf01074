// Stand-in for the FASP transfer SDK's enumerations (Aspera.Transfer, not served): the members part 002
// names, and the configuration values it parses by name (NONE|AES_128|..., FAIR|FIXED|..., and so on).
namespace Aspera.Transfer
{
	/// <summary>What a listener is told about.</summary>
	public enum TransferEvent
	{
		/// <summary>The session is running and takes files.</summary>
		Start,

		/// <summary>A file's data starts to reach its destination.</summary>
		Destination,

		/// <summary>A file ended: completed, or skipped.</summary>
		File,

		/// <summary>A file failed.</summary>
		FileError,

		/// <summary>A file was cut off by a cancel.</summary>
		Cancelled,

		/// <summary>The session failed.</summary>
		Error,

		/// <summary>The session ended.</summary>
		Stop,
	}

	/// <summary>The state of a session.</summary>
	public enum SessionState
	{
		Submitted,
		Connecting,
		Authenticating,
		Running,
		Finished,
		Error,
	}

	/// <summary>The state of one file.</summary>
	public enum FileState
	{
		Preparing,
		Running,
		Completed,
		Failed,

		/// <summary>Not copied: the overwrite policy kept the file already at the target.</summary>
		Skipped,
	}

	/// <summary>The rate policy.</summary>
	public enum Policy
	{
		FIXED,
		HIGH,
		FAIR,
		LOW,
		Fixed = FIXED,
	}

	/// <summary>How a partial file is checked before it is resumed.</summary>
	public enum Resume
	{
		OFF,
		FILE_ATTRIBUTES,
		SPARSE_CHECKSUM,
		FULL_CHECKSUM,
		Sparse = SPARSE_CHECKSUM,
	}

	/// <summary>The cipher of the data.</summary>
	public enum Cipher
	{
		NONE,
		AES_128,
		AES_192,
		AES_256,
		AES128 = AES_128,
	}

	/// <summary>When a file already at the target is replaced.</summary>
	public enum OverwritePolicy
	{
		ALWAYS,
		NEVER,
		DIFFERENT,
		DIFFERENT_AND_OLDER,
		OLDER,
		Always = ALWAYS,
	}
}
