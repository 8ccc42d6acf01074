namespace Relativity.Transfer.Aspera
{
	using System;

	using Relativity.Transfer.Aspera.Resources;

	using global::Aspera.Transfer;

	/// <summary>
	///     Contains a set of helper methods that deal with Aspera error codes, error messages, and error information.
	/// </summary>
	internal static class AsperaErrorHelper
	{
		/// <summary>
		///     Gets the default error message text.
		/// </summary>
		public static string DefaultErrorMessage => AsperaStrings.DefaultError;

		/// <summary>
		///     Checks if the supplied error code represents an actual Aspera error contained within the specification.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied erro code is valid; otherwise, <c>false</c>.</returns>
		public static bool IsValidErrorCode(int error) => error > AsperaErrorCodes.NoError && error <= AsperaErrorCodes.UndefinedError;

		/// <summary>
		///     Checks if the supplied error code equates to an Aspera file not found exception.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied error code is a file not found exception; otherwise, <c>false</c>.</returns>
		public static bool IsFileNotFoundErrorCode(int error) => error == AsperaErrorCodes.NoSuchFileError;

		/// <summary>
		///     Checks if the supplied error code equates to an Aspera file permissions exception.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied error code is a file permissions exception; otherwise, <c>false</c>.</returns>
		public static bool IsFilePermissionsErrorCode(int error) => error == AsperaErrorCodes.NoPermissionsError;

		/// <summary>
		///     Checks if the supplied error code equates to an Aspera 'bad path' exception.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied error code is a 'bad path' exception; otherwise, <c>false</c>.</returns>
		public static bool IsBadPathErrorCode(int error) => error == AsperaErrorCodes.BadPathError;

		/// <summary>
		///     Checks if the supplied error code equates to an Aspera license exception.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied error code is a license exception; otherwise, <c>false</c>.</returns>
		public static bool IsLicenseError(int error)
		{
			// Negative codes and int.MaxValue are treated as "no usable code" and rejected before
			// the switch. The switch alone would also return false for them, so this guard only
			// makes that rule explicit. The same guard appears in the other classifiers below.
			if (error < AsperaErrorCodes.NoError || error == int.MaxValue)
			{
				return false;
			}

			switch (error)
			{
				// LicenseRateExceededError is left out here, although GetIssueAttributes groups it
				// with these four codes. So a rate-exceeded session gets the threads-decrease hint
				// but is not made fatal by AsperaErrorStatistics.IsFatal.
				case AsperaErrorCodes.LicenseDuplicateError:
				case AsperaErrorCodes.LicenseNotFoundError:
				case AsperaErrorCodes.LicenseExpiredError:
				case AsperaErrorCodes.LicenseIllegalError:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		///     Checks if the supplied error code equates to an Aspera authentication exception.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied error code is an authentication exception; otherwise, <c>false</c>.</returns>
		public static bool IsAuthenticationError(int error)
		{
			// Only AuthenticationError counts. AuthorizationError and UnauthorizedError return
			// false, so they do not make a session fatal through AsperaErrorStatistics.IsFatal.
			if (error < AsperaErrorCodes.NoError || error == int.MaxValue)
			{
				return false;
			}

			return error == AsperaErrorCodes.AuthenticationError;
		}

		/// <summary>
		///     Checks if the supplied Aspera exception was thrown because the transfer was already completed.
		/// </summary>
		/// <param name="exception">The Aspera exception.</param>
		/// <returns><c>true</c> if the supplied Aspera exception is fatal; otherwise, <c>false</c>.</returns>
		public static bool IsFatalFaspException(FaspManagerException exception)
		{
			// The match is an ordinal, case-sensitive substring search on the exception message.
			// It depends on the engine's exact English wording. If exception or its Message is
			// null, this throws.
			if (exception.Message.Contains("Transfer already completed"))
			{
				return true;
			}

			return false;
		}

		/// <summary>
		///     Checks if an error code's error message should be supplied to the user.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <returns><c>true</c> if the supplied error code's error message should be supplied to the user; otherwise, <c>false</c>.</returns>
		public static bool IsErrorMessageVisible(int error)
		{
			// This switch is the whitelist for user-visible messages. A code not listed here gets
			// the default message from GetErrorMessage, even if that switch has a dedicated case
			// for it.
			if (error < AsperaErrorCodes.NoError || error == int.MaxValue)
			{
				return false;
			}

			// NoError, generic and internal codes, socket, thread, encryption, validation and
			// license-duplicate or rate codes are not listed, so users see only the default
			// message for them.
			switch (error)
			{
				case AsperaErrorCodes.NoSuchFileError:
				case AsperaErrorCodes.NoPermissionsError:
				case AsperaErrorCodes.NotDirectoryError:
				case AsperaErrorCodes.IsDirectoryError:
				case AsperaErrorCodes.LicenseRateExceededError:
				case AsperaErrorCodes.TransferTimeoutError:
				case AsperaErrorCodes.ConnectionError:
				case AsperaErrorCodes.ConnectionTimeoutError:
				case AsperaErrorCodes.ConnectionLostError:
				case AsperaErrorCodes.AuthenticationError:
				case AsperaErrorCodes.NotRegularError:
				case AsperaErrorCodes.TooManyFilesOpenError:
				case AsperaErrorCodes.FileTooBigError:
				case AsperaErrorCodes.NoSpaceLeftError:
				case AsperaErrorCodes.ReadOnlyFileSystemError:
				case AsperaErrorCodes.UserCancelError:
				case AsperaErrorCodes.LicenseNotFoundError:
				case AsperaErrorCodes.LicenseExpiredError:
				case AsperaErrorCodes.OutOfMemoryError:
				case AsperaErrorCodes.UnauthorizedError:
				case AsperaErrorCodes.DiskReadError:
				case AsperaErrorCodes.DiskWriteError:
				case AsperaErrorCodes.AuthorizationError:
				case AsperaErrorCodes.LicenseIllegalError:
				case AsperaErrorCodes.DataTransferTimeoutError:
				case AsperaErrorCodes.BadPathError:
				case AsperaErrorCodes.AlreadyExistsError:
				case AsperaErrorCodes.StatFailsError:
				case AsperaErrorCodes.UdpInitiationError:
				case AsperaErrorCodes.HttpConnectionError:
				case AsperaErrorCodes.FilePathTooLongError:
				case AsperaErrorCodes.IllegalCharsInPathError:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		///     Gets a user-friendly display error message for the supplied session statistics.
		/// </summary>
		/// <param name="stats">The session statistics.</param>
		/// <returns>A user-friendly display error message associated with the supplied stats.</returns>
		public static string GetDisplayErrorMessage(SessionStats stats)
		{
			// stats.ErrorDescription is passed through so a NoPermissionsError whose description
			// matches the not-enough-space resource is reported as out of space.
			string message = GetErrorMessage(stats.ErrorCode, stats.ErrorDescription);

			// A null or empty description adds nothing. Otherwise the raw engine text is appended
			// verbatim after the friendly message, for example "<friendly text> Details: <engine
			// text>".
			if (!string.IsNullOrEmpty(stats.ErrorDescription))
			{
				message += " Details: " + stats.ErrorDescription;
			}

			return message;
		}

		/// <summary>
		///     Gets a user-friendly error message for the specified error code and error description.
		/// </summary>
		/// <param name="error">The error code.</param>
		/// <param name="errorDescription">The error description.</param>
		/// <returns>A user-friendly error message associated with the supplied error code and description.</returns>
		public static string GetErrorMessage(int error, string errorDescription)
		{
			// This mirrors the guard in IsErrorMessageVisible, which would also reject these
			// values. The result is the same either way: the default message.
			if (error < AsperaErrorCodes.NoError || error == int.MaxValue)
			{
				return DefaultErrorMessage;
			}

			// Because of this gate, only codes whitelisted in IsErrorMessageVisible reach the
			// switch. Cases such as GenericAscpError or VLinkError below are never reached. To
			// show one of them, add it to IsErrorMessageVisible as well.
			if (!IsErrorMessageVisible(error))
			{
				return DefaultErrorMessage;
			}

			switch (error)
			{
				case AsperaErrorCodes.AlreadyExistsError:
					return AsperaStrings.AlreadyExistsError;
				case AsperaErrorCodes.AmbiguousTargerError:
					return AsperaStrings.AmbiguousTargerError;
				case AsperaErrorCodes.AuthenticationError:
					return AsperaStrings.AuthenticationError;
				case AsperaErrorCodes.AuthorizationError:
					return AsperaStrings.AuthorizationError;
				case AsperaErrorCodes.BadConfigurationError:
					return AsperaStrings.BadConfigurationError;
				case AsperaErrorCodes.BadPathError:
					return AsperaStrings.BadPathError;
				case AsperaErrorCodes.BandwidthMeasurementError:
					return AsperaStrings.BandwidthMeasurementError;
				case AsperaErrorCodes.ConnectionError:
					return AsperaStrings.ConnectionError;
				case AsperaErrorCodes.ConnectionLostError:
					return AsperaStrings.ConnectionLostError;
				case AsperaErrorCodes.ConnectionTimeoutError:
					return AsperaStrings.ConnectionTimeoutError;
				case AsperaErrorCodes.DataTransferTimeoutError:
					return AsperaStrings.DataTransferTimeoutError;
				case AsperaErrorCodes.DiskReadError:
					return AsperaStrings.DiskReadError;
				case AsperaErrorCodes.DiskWriteError:
					return AsperaStrings.DiskWriteError;
				case AsperaErrorCodes.FileDecryptionError:
					return AsperaStrings.FileDecryptionError;
				case AsperaErrorCodes.FileEncryptionError:
					return AsperaStrings.FileEncryptionError;
				case AsperaErrorCodes.FilePathTooLongError:
					return AsperaStrings.FilePathTooLongError;
				case AsperaErrorCodes.FileTableOverflowError:
					return AsperaStrings.FileTableOverflowError;
				case AsperaErrorCodes.FileTooBigError:
					return AsperaStrings.FileTooBigError;
				case AsperaErrorCodes.GenericAscpError:
					return AsperaStrings.GenericAscpError;
				case AsperaErrorCodes.GenericFaspProtocolError:
					return AsperaStrings.GenericFaspProtocolError;
				case AsperaErrorCodes.HttpConnectionError:
					return AsperaStrings.HttpConnectionError;
				case AsperaErrorCodes.IllegalCharsInPathError:
					return AsperaStrings.IllegalCharsInPathError;
				case AsperaErrorCodes.InsecureConnectionError:
					return AsperaStrings.InsecureConnectionError;
				case AsperaErrorCodes.InternalError:
					return AsperaStrings.InternalError;
				case AsperaErrorCodes.IsDirectoryError:
					return AsperaStrings.IsDirectoryError;
				case AsperaErrorCodes.LicenseDuplicateError:
					return AsperaStrings.LicenseDuplicateError;
				case AsperaErrorCodes.LicenseExpiredError:
					return AsperaStrings.LicenseExpiredError;
				case AsperaErrorCodes.LicenseIllegalError:
					return AsperaStrings.LicenseIllegalError;
				case AsperaErrorCodes.LicenseNotFoundError:
					return AsperaStrings.LicenseNotFoundError;
				case AsperaErrorCodes.LicenseRateExceededError:
					return AsperaStrings.LicenseRateExceededError;
				case AsperaErrorCodes.NoPermissionsError:
					// The engine reports a full disk under the permissions code. An exact,
					// case-sensitive match of the description against the resource text turns it
					// into the no-space message. Any other wording, or a null description, keeps
					// the permissions message.
					return string.Equals(errorDescription, AsperaStrings.ThereIsNotEnoughtSpaceError) ? AsperaStrings.NoSpaceLeftError : AsperaStrings.NoPermissionsError;
				case AsperaErrorCodes.NoSpaceLeftError:
					return AsperaStrings.NoSpaceLeftError;
				case AsperaErrorCodes.NoSuchFileError:
					return AsperaStrings.NoSuchFileError;
				case AsperaErrorCodes.NotDirectoryError:
					return AsperaStrings.NotDirectoryError;
				case AsperaErrorCodes.NothingError:
					return AsperaStrings.NothingError;
				case AsperaErrorCodes.NotRegularError:
					return AsperaStrings.NotRegularError;
				case AsperaErrorCodes.OutOfMemoryError:
					return AsperaStrings.OutOfMemoryError;
				case AsperaErrorCodes.PeerAbortedSessionError:
					return AsperaStrings.PeerAbortedSessionError;
				case AsperaErrorCodes.ReadOnlyFileSystemError:
					return AsperaStrings.ReadOnlyFileSystemError;
				case AsperaErrorCodes.ReceiverReceiveError:
					return AsperaStrings.ReceiverReceiveError;
				case AsperaErrorCodes.ReceiverSendError:
					return AsperaStrings.ReceiverSendError;
				case AsperaErrorCodes.SocketSetupError:
					return AsperaStrings.SocketSetupError;
				case AsperaErrorCodes.SomeFilesError:
					return AsperaStrings.SomeFilesError;
				case AsperaErrorCodes.StartValidationError:
					return AsperaStrings.StartValidationError;
				case AsperaErrorCodes.StatFailsError:
					return AsperaStrings.StatFailsError;
				case AsperaErrorCodes.StopValidationError:
					return AsperaStrings.StopValidationError;
				case AsperaErrorCodes.ThreadSpawnError:
					return AsperaStrings.ThreadSpawnError;
				case AsperaErrorCodes.ThresholdValidationError:
					return AsperaStrings.ThresholdValidationError;
				case AsperaErrorCodes.TooManyFilesOpenError:
					return AsperaStrings.TooManyFilesOpenError;
				case AsperaErrorCodes.TransferError:
					return AsperaStrings.TransferError;
				case AsperaErrorCodes.TransferTimeoutError:
					return AsperaStrings.TransferTimeoutError;
				case AsperaErrorCodes.UdpInitiationError:
					return AsperaStrings.UdpInitiationError;
				case AsperaErrorCodes.UnauthorizedError:
					return AsperaStrings.UnauthorizedError;
				case AsperaErrorCodes.UndefinedError:
					return AsperaStrings.UndefinedError;
				case AsperaErrorCodes.UsageError:
					return AsperaStrings.UsageError;
				case AsperaErrorCodes.UserCancelError:
					return AsperaStrings.UserCancelError;
				case AsperaErrorCodes.VLinkError:
					return AsperaStrings.VLinkError;
				default:
					return AsperaStrings.DefaultError;
			}
		}

		/// <summary>
		///     Gets the item issue attributes that relate to the supplied Aspera error code.
		/// </summary>
		/// <param name="errorCode">The error code.</param>
		/// <param name="errorDescription">The error description.</param>
		/// <param name="configuration">The Aspera client configuration.</param>
		/// <returns>Issue attributes.</returns>
		public static IssueAttributes GetIssueAttributes(int? errorCode, string errorDescription, ClientConfiguration configuration)
		{
			// A null errorCode matches no case and yields IssueAttributes.None.
			switch (errorCode)
			{
				// These timeout codes carry Retry, so the item can be retried instead of
				// failed outright.
				case AsperaErrorCodes.TransferTimeoutError:
				case AsperaErrorCodes.ConnectionTimeoutError:
				case AsperaErrorCodes.DataTransferTimeoutError:
					return IssueAttributes.Timeout | IssueAttributes.Retry;

				case AsperaErrorCodes.AlreadyExistsError:
					return IssueAttributes.Overwrite;

				case AsperaErrorCodes.NoSuchFileError:
					return IssueAttributes.FileNotFound | IssueAttributes.Retry;

				case AsperaErrorCodes.AuthenticationError:
				case AsperaErrorCodes.UnauthorizedError:
					return IssueAttributes.Authentication;

				// If the description equals the not-enough-space resource, the item is always
				// failed, whatever the retry settings say.
				case AsperaErrorCodes.NoPermissionsError:
					// As in GetErrorMessage, a null description with NoPermissionsError keeps the
					// permissions attributes.
					if (string.Equals(errorDescription, AsperaStrings.ThereIsNotEnoughtSpaceError))
					{
						return IssueAttributes.StorageOutOfSpace | IssueAttributes.Permanent;
					}

					// When permission retries are enabled, Permanent is omitted so the item stays
					// eligible for another attempt. BadPathError below follows the same pattern.
					if (configuration.PermissionErrorsRetry)
					{
						return IssueAttributes.ReadWritePermissions;
					}

					return IssueAttributes.ReadWritePermissions | IssueAttributes.Permanent;

				case AsperaErrorCodes.BadPathError:
					if (configuration.BadPathErrorsRetry)
					{
						return IssueAttributes.InvalidPath;
					}

					return IssueAttributes.InvalidPath | IssueAttributes.Permanent;

				case AsperaErrorCodes.DiskReadError:
				case AsperaErrorCodes.DiskWriteError:
					return IssueAttributes.StorageReadWrite | IssueAttributes.Retry;

				case AsperaErrorCodes.FilePathTooLongError:
					return IssueAttributes.LongPath | IssueAttributes.Permanent;

				case AsperaErrorCodes.IllegalCharsInPathError:
					return IssueAttributes.InvalidCharacters | IssueAttributes.Permanent;

				// Every license code, including rate-exceeded, maps to Licensing and
				// nothing else. None of them carries Permanent or Retry.
				case AsperaErrorCodes.LicenseDuplicateError:
				case AsperaErrorCodes.LicenseRateExceededError:
				case AsperaErrorCodes.LicenseNotFoundError:
				case AsperaErrorCodes.LicenseExpiredError:
				case AsperaErrorCodes.LicenseIllegalError:
					return IssueAttributes.Licensing;

				case AsperaErrorCodes.NoSpaceLeftError:
					return IssueAttributes.StorageOutOfSpace | IssueAttributes.Retry;
			}

			// Codes without a case here, including NoError, get no issue attributes.
			return IssueAttributes.None;
		}

		/// <summary>
		/// Normalizes the aspera error dto message.
		/// </summary>
		/// <param name="message">The message.</param>
		private static void NormalizeAsperaErrorDtoMessage(ref string message)
		{
			// Trailing whitespace is removed first so the period check looks at the real last
			// character. For example, "Failed  " becomes "Failed.". A null message throws.
			message = message.TrimEnd();
			if (!message.EndsWith(".", StringComparison.OrdinalIgnoreCase))
			{
				message += ".";
			}
		}
	}
}
