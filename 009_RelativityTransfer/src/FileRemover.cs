/*
 * Deletes a file through a file system service and retries when deletion throws an IOException,
 * waiting longer before each retry. The constructor builds the retry policy unless one is
 * supplied, and wires it to a callback that runs before every retry. When the exception message
 * says another process holds the file, that callback pulls the path out of the message, asks
 * InUseDetection which processes use it, and writes one structured error entry. Exceptions other
 * than IOException are not retried.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.IO;
	using System.Text;
	using System.Text.RegularExpressions;

	using Polly;

	internal class FileRemover : IFileRemover
	{
		/// <summary>
		/// Group 1 captures the quoted path. Messages with any other wording do not match, so those
		/// retries are not logged.
		/// </summary>
		private const string _UNAVAILABLE_FILE_MESSAGE_PATTERN = "The process cannot access the file '(.+)' because it is being used by another process";
		private const int _RETRY_COUNT_AFTER_FIRST_FAILED_ATTEMPT = 3;
		/// <summary>
		/// Retry n waits 3^n seconds, so the three retries wait 3, 9 and 27 seconds, about 39
		/// seconds in all before the last attempt.
		/// </summary>
		private const double _SLEEP_SECONDS_PER_RETRY_POW_BASE = 3;

		private readonly ITransferLog log;
		private readonly IFileSystemService fileSystemService;
		private readonly Policy policy;

		public FileRemover(ITransferLog log, IFileSystemService fileSystemService = null, Policy policy = null)
		{
			// The log must be assigned before the default policy is built, because that policy's
			// retry callback writes to it.
			this.log = log ?? throw new ArgumentNullException(nameof(log));

			this.fileSystemService = fileSystemService ?? new FileSystemService();
			this.policy = policy ?? CreateDeleteFilePolicy(LogPolicyException);
		}

		public void RemoveFile(string path)
		{
			// There are up to four attempts. If the fourth also throws an IOException, Polly
			// rethrows it to the caller.
			policy.Execute(() => fileSystemService.DeleteFile(path));
		}

		private Policy CreateDeleteFilePolicy(Action<Exception, TimeSpan, int, Context> onRetry)
		{
			TimeSpan SleepTimespan(int retryNumber)
			{
				return TimeSpan.FromSeconds(Math.Pow(_SLEEP_SECONDS_PER_RETRY_POW_BASE, retryNumber));
			}

			// Polly calls onRetry before each wait, passing retry numbers 1 to 3.
			return Policy.Handle<IOException>().WaitAndRetry(_RETRY_COUNT_AFTER_FIRST_FAILED_ATTEMPT, SleepTimespan, onRetry);
		}

		private void LogPolicyException(Exception exception, TimeSpan span, int retry, Context context)
		{
			// IOExceptions with other messages are still retried, just without a log entry.
			if (IsCannotAccessFileException(exception))
			{
				var details = new List<object>();

				string unavailableFilePath = UnavailableFilePath(exception.Message);

				// Each placeholder appended to the template needs a matching value added to
				// details in the same order, or the values shift into the wrong fields.
				var messageBuilder = new StringBuilder("Error deleting file '{Path}', retry #{Retry}.");
				details.Add(unavailableFilePath);
				details.Add(retry);

				IList<Process> processes = InUseDetection.GetProcessesUsingFiles(new[] {unavailableFilePath});
				messageBuilder.Append(" There are {ProcessCount} presses using it.");
				details.Add(processes.Count);
				for (var i = 0; i < processes.Count; i++)
				{
					Process process = processes[i];
					messageBuilder.Append(" Process #{ProcessNumber}:");
					details.Add(i + 1);
					messageBuilder.Append(" Name: {ProcessName}");
					details.Add(process.ProcessName);
					messageBuilder.Append(", Id: {ProcessId}");
					details.Add(process.Id);
					messageBuilder.Append(", Start time (UTC): {ProcessStartTime}");
					// Each property read is guarded so that a process that cannot be inspected
					// still adds a value for every placeholder, which keeps details aligned.
					try
					{
						details.Add(process.StartTime.ToUniversalTime());
					}
					catch (Exception e) when (e is Win32Exception || e is InvalidOperationException)
					{
						details.Add("INFORMATION UNAVAILABLE");
					}

					messageBuilder.Append(", User name: {ProcessUser}");
					try
					{
						details.Add(process.StartInfo.UserName);
					}
					catch (InvalidOperationException)
					{
						details.Add("INFORMATION UNAVAILABLE");
					}
					messageBuilder.Append(", Process file: {ProcessFile}");
					try
					{
						// MainModule can be null here, and then null is logged as the file name.
						details.Add(process.MainModule?.FileName);
					}
					catch (Win32Exception)
					{
						details.Add("INFORMATION UNAVAILABLE");
					}

					messageBuilder.Append(".");
				}

				log.LogError(messageBuilder.ToString(), details.ToArray());
			}
		}

		private static string UnavailableFilePath(string exceptionMessage)
		{
			// This is only called after IsCannotAccessFileException has confirmed a match, so
			// group 1 holds the path.
			return Regex.Match(exceptionMessage, _UNAVAILABLE_FILE_MESSAGE_PATTERN).Groups[1].Value;
		}

		private static bool IsCannotAccessFileException(Exception exception)
		{
			// The null checks run first so the regex never receives a null message.
			return exception != null
			    && exception.Message != null
			    && Regex.IsMatch(exception.Message, _UNAVAILABLE_FILE_MESSAGE_PATTERN);
		}
	}
}
