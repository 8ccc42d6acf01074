/*
 * Maps exceptions raised during file-share transfers to user-facing messages from
 * FileShareStrings, with an overload that uses the transfer path to add a long-path warning for
 * file and directory not-found errors.
 */
using System;
using System.IO;
using Relativity.Transfer.FileShare.Resources;

namespace Relativity.Transfer.FileShare
{
	internal class FileshareErrorHelper
	{
		public static string GetErrorMessage(Exception exception)
		{
			if (exception is ArgumentException)
			{
				return FileShareStrings.TransferCommandArgumentExceptionMessage;
			}
			// PathTooLongException derives from IOException, so it must be tested before the
			// IOException branch or it would be reported as an overwrite failure.
			if (exception is PathTooLongException)
			{
				return FileShareStrings.TransferCommandLongPathExceptionMessage;
			}
			if (exception is IOException)
			{
				if (IsDiskFull(exception))
				{
					return FileShareStrings.TransferCommandDiskFullExceptionMessage;
				}
				return FileShareStrings.TransferCommandOverwriteExceptionMessage;
			}
			if (exception is NotSupportedException)
			{
				return FileShareStrings.TransferCommandInvalidFormatExceptionMessage;
			}
			return exception.Message;
		}

		public static string GetErrorMessage(TransferPath path, Exception exception)
		{
			string text = GetErrorMessage(exception);
			// FileNotFoundException would otherwise carry the disk-full or overwrite text from the
			// IOException branch; here that text is replaced outright.
			if (exception is FileNotFoundException)
			{
				text = FileShareStrings.TransferCommandFileNotFoundCheckLogs;
				if (path.SourcePath.Length >= 260)
				{
					text += FileShareStrings.LongPathWarningMessage;
				}
				return text;
			}
			// DirectoryNotFoundException keeps the IOException-derived text and only gets the
			// warning appended, e.g. for a 300-character target path.
			if (exception is DirectoryNotFoundException && !string.IsNullOrEmpty(path.TargetPath) && path.TargetPath.Length >= 260)
			{
				text += FileShareStrings.LongPathWarningMessage;
			}
			return text;
		}

		/// <summary>
		/// Compares the HResult against two fixed codes; any other IOException falls through to the
		/// overwrite message.
		/// </summary>
		public static bool IsDiskFull(Exception ex)
		{
			return ex.HResult == -2147024857 || ex.HResult == -2147024784;
		}
	}
}
