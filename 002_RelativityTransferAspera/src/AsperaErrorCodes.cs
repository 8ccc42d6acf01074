namespace Relativity.Transfer.Aspera
{
	using System.Collections.Generic;

	using Relativity.Transfer.Aspera.Resources;

	/// <summary>
	///     Describes the Aspera error codes.
	/// </summary>
	internal static class AsperaErrorCodes
	{
		/// <summary>Session completed successfully.</summary>
		public const int NoError = 0;

		/// <summary>Generic FASP error code.</summary>
		public const int GenericFaspProtocolError = 1;

		/// <summary>Generic error code. Some files may have been skipped.</summary>
		/// <remarks>Unhandled ASCP error occurred.</remarks>
		public const int GenericAscpError = 2;

		/// <summary>A source file pattern is a directory, but destination is not, or a target of an upload is ambiguous.</summary>
		public const int AmbiguousTargerError = 3;

		/// <summary>No such file or directory.</summary>
		public const int NoSuchFileError = 4;

		/// <summary>No permission to access source.</summary>
		public const int NoPermissionsError = 5;

		/// <summary>Destination is not a directory.</summary>
		public const int NotDirectoryError = 6;

		/// <summary>Destination is a directory.</summary>
		public const int IsDirectoryError = 7;

		/// <summary>Invalid arguments.</summary>
		public const int UsageError = 8;

		/// <summary>Duplicate FASP licenses.</summary>
		public const int LicenseDuplicateError = 9;

		/// <summary>Exceeded license session agreement limits.</summary>
		public const int LicenseRateExceededError = 10;

		/// <summary>Internal error.</summary>
		public const int InternalError = 11;

		/// <summary>General FASP data transfer error. Most transfers abort on this error.</summary>
		public const int TransferError = 12;

		/// <summary>Session stopped due to timeout based on Transfer Inactivity Timeout.</summary>
		public const int TransferTimeoutError = 13;

		/// <summary>Session stopped due to problems establishing SSH connection.</summary>
		public const int ConnectionError = 14;

		/// <summary>Session stopped because the connection timed out.</summary>
		public const int ConnectionTimeoutError = 15;

		/// <summary>Session stopped because the connection was lost.</summary>
		public const int ConnectionLostError = 16;

		/// <summary>Could not send to the network.</summary>
		public const int ReceiverSendError = 17;

		/// <summary>Could not receive from the network.</summary>
		public const int ReceiverReceiveError = 18;

		/// <summary>Failed to authenticate user.</summary>
		public const int AuthenticationError = 19;

		/// <summary>No files to transfer.</summary>
		public const int NothingError = 20;

		/// <summary>Not a regular file.</summary>
		public const int NotRegularError = 21;

		/// <summary>File table overflow.</summary>
		public const int FileTableOverflowError = 22;

		/// <summary>Too many files open.</summary>
		public const int TooManyFilesOpenError = 23;

		/// <summary>File too big.</summary>
		public const int FileTooBigError = 24;

		/// <summary>No space left.</summary>
		public const int NoSpaceLeftError = 25;

		/// <summary>Read-only file system.</summary>
		public const int ReadOnlyFileSystemError = 26;

		/// <summary>Transfers completed, but some files failed.</summary>
		public const int SomeFilesError = 27;

		/// <summary>Session aborted by user.</summary>
		public const int UserCancelError = 28;

		/// <summary>License not found.</summary>
		public const int LicenseNotFoundError = 29;

		/// <summary>License has expired.</summary>
		public const int LicenseExpiredError = 30;

		/// <summary>Setup of UDP/TCP sockets failed.</summary>
		public const int SocketSetupError = 31;

		/// <summary>Malloc failed, crucial exception is generated before exit.</summary>
		public const int OutOfMemoryError = 32;

		/// <summary>Thread spawn failed.</summary>
		public const int ThreadSpawnError = 33;

		/// <summary>Authorization request denied.</summary>
		public const int UnauthorizedError = 34;

		/// <summary>Disk read error.</summary>
		public const int DiskReadError = 35;

		/// <summary>Disk write error.</summary>
		public const int DiskWriteError = 36;

		/// <summary>Authorization failed.</summary>
		public const int AuthorizationError = 37;

		/// <summary>License is invalid.</summary>
		public const int LicenseIllegalError = 38;

		/// <summary>Peer termination. Peer aborted session.</summary>
		public const int PeerAbortedSessionError = 39;

		/// <summary>Session stopped due to timeout based on Data Transfer Inactivity Timeout.</summary>
		public const int DataTransferTimeoutError = 40;

		/// <summary>General error returned by OS functions invalid path.</summary>
		public const int BadPathError = 41;

		/// <summary>Item already exists.</summary>
		public const int AlreadyExistsError = 42;

		/// <summary>Stat failed.</summary>
		public const int StatFailsError = 43;

		/// <summary>First UDP packet was not received.</summary>
		public const int UdpInitiationError = 44;

		/// <summary>Bandwidth measurement error.</summary>
		public const int BandwidthMeasurementError = 45;

		/// <summary>Vlink no link operation failed.</summary>
		public const int VLinkError = 46;

		/// <summary>HTTP fallback error.</summary>
		public const int HttpConnectionError = 47;

		/// <summary>Encryption specific error.</summary>
		public const int FileEncryptionError = 48;

		/// <summary>Decryption error.</summary>
		public const int FileDecryptionError = 49;

		/// <summary>Invalid Connection Manager configuration.</summary>
		public const int BadConfigurationError = 50;

		/// <summary>No security principal negotiated for the session.</summary>
		public const int InsecureConnectionError = 51;

		/// <summary>Ascp start validation error.</summary>
		public const int StartValidationError = 52;

		/// <summary>Ascp stop validation error.</summary>
		public const int StopValidationError = 53;

		/// <summary>Ascp threshold monitor start validation error.</summary>
		public const int ThresholdValidationError = 54;

		/// <summary>File path too long error.</summary>
		public const int FilePathTooLongError = 55;

		/// <summary>Illegal chars in path error.</summary>
		public const int IllegalCharsInPathError = 56;

		/// <summary>Unspecified error.</summary>
		public const int UndefinedError = 57;

		/// <summary>
		///     Gets the error string representing the error code.
		/// </summary>
		/// <param name="code">The error code returned by Aspera.</param>
		/// <returns>The error string representing the error code defined by Aspera.</returns>
		public static string GetExplanation(int code)
		{
			// Any code outside the table, including negative codes and codes above UndefinedError,
			// falls through to a fixed placeholder name instead of throwing KeyNotFoundException.
			// The dictionary is read-only and static, so this lookup needs no locking.
			if (!ErrorCodes.ContainsKey(code))
			{
				// This placeholder is a literal name, not a resource string, so it is never
				// localized. It also differs from every name stored in the table, so callers can
				// tell an unknown code apart from a known one.
				return "UnknownAsperaErrorCode";
			}

			// The value is an identifier-style name for logs, not a user-facing message. The
			// user-facing text comes from AsperaErrorHelper.GetErrorMessage. For
			// AmbiguousTargerError the stored name is spelled "AmbiguousTargetError", so the
			// constant name and the returned string differ.
			return ErrorCodes[code];
		}

		/// <summary>The error code dictionary.</summary>
		private static readonly IReadOnlyDictionary<int, string> ErrorCodes = new Dictionary<int, string>
		                                                                      {
			                                                                      { NoError, "NoError" },
			                                                                      { GenericFaspProtocolError, "GenericFaspProtocolError" },
			                                                                      { GenericAscpError, "GenericAscpError" },
			                                                                      { AmbiguousTargerError, "AmbiguousTargetError" },
			                                                                      { NoSuchFileError, "NoSuchFileError" },
			                                                                      { NoPermissionsError, "NoPermissionsError" },
			                                                                      { NotDirectoryError, "NotDirectoryError" },
			                                                                      { IsDirectoryError, "IsDirectoryError" },
			                                                                      { UsageError, "UsageError" },
			                                                                      { LicenseDuplicateError, "LicenseDuplicateError" },
			                                                                      { LicenseRateExceededError, "LicenseRateExceededError" },
			                                                                      { InternalError, "InternalError" },
			                                                                      { TransferError, "TransferError" },
			                                                                      { TransferTimeoutError, "TransferTimeoutError" },
			                                                                      { ConnectionError, "ConnectionError" },
			                                                                      { ConnectionTimeoutError, "ConnectionTimeoutError" },
			                                                                      { ConnectionLostError, "ConnectionLostError" },
			                                                                      { ReceiverSendError, "ReceiverSendError" },
			                                                                      { ReceiverReceiveError, "ReceiverReceiveError" },
			                                                                      { AuthenticationError, "AuthenticationError" },
			                                                                      { NothingError, "NothingError" },
			                                                                      { NotRegularError, "NotRegularError" },
			                                                                      { FileTableOverflowError, "FileTableOverflowError" },
			                                                                      { TooManyFilesOpenError, "TooManyFilesOpenError" },
			                                                                      { FileTooBigError, "FileTooBigError" },
			                                                                      { NoSpaceLeftError, "NoSpaceLeftError" },
			                                                                      { ReadOnlyFileSystemError, "ReadOnlyFileSystemError" },
			                                                                      { SomeFilesError, "SomeFilesError" },
			                                                                      { UserCancelError, "UserCancelError" },
			                                                                      { LicenseNotFoundError, "LicenseNotFoundError" },
			                                                                      { LicenseExpiredError, "LicenseExpiredError" },
			                                                                      { SocketSetupError, "SocketSetupError" },
			                                                                      { OutOfMemoryError, "OutOfMemoryError" },
			                                                                      { ThreadSpawnError, "ThreadSpawnError" },
			                                                                      { UnauthorizedError, "UnauthorizedError" },
			                                                                      { DiskReadError, "DiskReadError" },
			                                                                      { DiskWriteError, "DiskWriteError" },
			                                                                      { AuthorizationError, "AuthorizationError" },
			                                                                      { LicenseIllegalError, "LicenseIllegalError" },
			                                                                      { PeerAbortedSessionError, "PeerAbortedSessionError" },
			                                                                      { DataTransferTimeoutError, "DataTransferTimeoutError" },
			                                                                      { BadPathError, "BadPathError" },
			                                                                      { AlreadyExistsError, "AlreadyExistsError" },
			                                                                      { StatFailsError, "StatFailsError" },
			                                                                      { UdpInitiationError, "UdpInitiationError" },
			                                                                      { BandwidthMeasurementError, "BandwidthMeasurementError" },
			                                                                      { VLinkError, "VLinkError" },
			                                                                      { HttpConnectionError, "HttpConnectionError" },
			                                                                      { FileEncryptionError, "FileEncryptionError" },
			                                                                      { FileDecryptionError, "FileDecryptionError" },
			                                                                      { BadConfigurationError, "BadConfigurationError" },
			                                                                      { InsecureConnectionError, "InsecureConnectionError" },
			                                                                      { StartValidationError, "StartValidationError" },
			                                                                      { StopValidationError, "StopValidationError" },
			                                                                      { ThresholdValidationError, "ThresholdValidationError" },
			                                                                      { FilePathTooLongError, "FilePathTooLongError" },
			                                                                      { IllegalCharsInPathError, "IllegalCharsInPathError" },
			                                                                      { UndefinedError, "UndefinedError" },
		                                                                      };
	}
}
