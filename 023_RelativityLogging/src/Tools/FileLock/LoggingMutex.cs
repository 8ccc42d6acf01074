/*
 * Serialises access to one file across threads and processes with a named system mutex. UseLock
 * runs the callback while holding the mutex, and a false result makes the retry policy wait and
 * run it again.
 */
using System;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using Polly;
using Polly.Retry;

namespace Relativity.Logging.Tools.FileLock
{
	public class LoggingMutex : ILoggingMutex
	{
		private bool _disposed = false;
		private Mutex _fileLock;
		private readonly RetryPolicy<bool> _retry;
		private static readonly string _ABANDON_MUTEX = "Mutex on some process was abandoned.";
		private static readonly char _BACKSLASH = '\\';
		private static readonly char _FORWARDSLASH = '/';
		private static readonly int _READ_RETRY_COUNT = 24;
		private static readonly int _READ_RETRY_WAIT_IN_SECONDS = 5;
		/// <summary>
		/// 24 retries five seconds apart give 120 seconds of waiting after the first attempt.
		/// </summary>
		private static readonly int _TOTAL_READ_TIME = _READ_RETRY_WAIT_IN_SECONDS * _READ_RETRY_COUNT;
		
		public LoggingMutex(string path)
		{
			CreateMutext(path);

			// Only a false result is retried; an exception thrown by the callback is not handled
			// by this policy and reaches the caller.
			_retry = Policy<bool>
				.HandleResult(false)
				.WaitAndRetry(_READ_RETRY_COUNT, retryCount => TimeSpan.FromSeconds(_READ_RETRY_WAIT_IN_SECONDS),
					(result, waitTime, count ,context) =>
					{
						InternalLogger.Write("Failed to read configuration file." +
						                     $"\n Attempt number {count} out of {_READ_RETRY_COUNT}. " +
						                     $"\n Retrying every {_READ_RETRY_WAIT_IN_SECONDS} seconds for a total of {_TOTAL_READ_TIME} seconds." +
						                     $"\n Attempt CorrelationID: {context.CorrelationId}");
					});
		}

		private void CreateMutext(string path)
		{
			// Every process that opens the same file derives the same name, e.g.
			// C:\Logs\App.config becomes c:/logs/app.config; backslashes are replaced because a
			// backslash in a mutex name is read as a namespace prefix.
			string mutexName = Path.GetFullPath(path).ToLowerInvariant().Replace(_BACKSLASH, _FORWARDSLASH);
			MutexSecurity mutexsecurity = new MutexSecurity();
			// Full control for the everyone group lets processes under other accounts open and
			// wait on the same mutex.
			MutexAccessRule rule = new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow);
			mutexsecurity.AddAccessRule(rule);
			_fileLock = new Mutex(false, mutexName, out bool mutexwasCreated);
			// Mono has no mutex ACLs (PlatformNotSupportedException); there the mutex locks without one.
			try { _fileLock.SetAccessControl(mutexsecurity); } catch (PlatformNotSupportedException) { }
		}
		public void Dispose(bool disposing)
		{
			if (_disposed)
			{
				return;
			}
			if (disposing)
			{
				Dispose();
			}
			_disposed = true;
		}

		public void Dispose()
		{
			_fileLock?.Close();
		}

		public void UseLock(Func<bool> useFile)
		{
			_retry.Execute(() => ExecuteUseLock(useFile));
		}

		private bool ExecuteUseLock(Func<bool> useFile)
		{
			bool retval = false;
			try
			{
				_fileLock.WaitOne();
			}
			catch (AbandonedMutexException)
			{
				InternalLogger.Write(_ABANDON_MUTEX);
			}
			try
			{
				retval = useFile();
			}
			finally
			{
				_fileLock?.ReleaseMutex();
			}
			return retval;
		}
	}
}
