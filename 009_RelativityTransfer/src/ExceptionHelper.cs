/*
 * Classifies exceptions as fatal, path-related or a suspected HTTP timeout. The fatal and path
 * checks compare the exception's exact runtime type with fixed lists, so a subclass of a listed
 * type does not match. Reads of those lists are serialized through a shared lock.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Net.Http;
	using System.Security;
	using System.Threading;
	using System.Threading.Tasks;

	internal static class ExceptionHelper
	{
		private static readonly object SyncRoot = new object();

		private static readonly List<Type> FatalExceptionCandidates = new List<Type>
			{
				typeof(AccessViolationException),
				typeof(ApplicationException),
				typeof(BadImageFormatException),
				typeof(DivideByZeroException),
				typeof(DllNotFoundException),
				typeof(EntryPointNotFoundException),
				typeof(InsufficientMemoryException),
				typeof(NullReferenceException),
				typeof(OutOfMemoryException),
				typeof(OverflowException),
				typeof(SecurityException),
				typeof(StackOverflowException),
				typeof(ThreadAbortException)
			};

		private static readonly List<Type> PathExceptionCandidates = new List<Type>
			{
				typeof(DirectoryNotFoundException),
				typeof(PathTooLongException),
				typeof(UnauthorizedAccessException)
			};

		/// <summary>
		/// Extension method that throws on null. It returns true only when GetType() equals one of
		/// the fatal candidates exactly.
		/// </summary>
		public static bool IsFatalException(this Exception exception)
		{
			if (exception == null)
			{
				throw new ArgumentNullException("exception");
			}

			lock (SyncRoot)
			{
				Type exceptionType = exception.GetType();
				bool result = FatalExceptionCandidates.Any(exceptionCandidateType => exceptionType == exceptionCandidateType);
				return result;
			}
		}

		/// <summary>
		/// Returns false for null, for non-aggregate exceptions, and when the direct inner
		/// exception is not a TaskCanceledException. It returns true only when that inner
		/// exception's token was never cancelled.
		/// </summary>
		public static bool IsSuspectedHttpTimeoutException(Exception exception)
		{
			if (!(exception is AggregateException aggregateException) || !(aggregateException.InnerException is TaskCanceledException))
			{
				return false;
			}

			// if the token doesn't say it was canceled, but a TCE is thrown
			// it likely means that the HttpClient got a timeout.
			return !((TaskCanceledException)aggregateException.InnerException).CancellationToken.IsCancellationRequested;
		}

		/// <summary>
		/// Throws on null. For example, a DirectoryNotFoundException matches, while an IOException
		/// does not.
		/// </summary>
		public static bool IsPathException(Exception exception)
		{
			if (exception == null)
			{
				throw new ArgumentNullException("exception");
			}

			lock (SyncRoot)
			{
				Type exceptionType = exception.GetType();
				bool result = PathExceptionCandidates.Any(exceptionCandidateType => exceptionType == exceptionCandidateType);
				return result;
			}
		}
	}
}
