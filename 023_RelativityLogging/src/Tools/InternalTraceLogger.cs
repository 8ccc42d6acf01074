/*
 * Sends internal messages to System.Diagnostics Trace as warnings, formatted by
 * InternalLoggingConstants; the instance Write uses the options captured at construction unless
 * others are passed.
 */
using System.Diagnostics;

namespace Relativity.Logging.Tools
{
	public class InternalTraceLogger : IInternalLogger
	{
		private LoggerOptions _options;
		public InternalTraceLogger(LoggerOptions options)
		{
			_options = options;
		}

		public void Write(string message)
		{
			Write(message, _options);
		}

		public void Write(string message, LoggerOptions options)
		{
			Trace.TraceWarning(InternalLoggingConstants.DecoratedWrite(message, options));
		}

		void IInternalLogger.WriteFromExternal(string message, LoggerOptions options)
		{
			WriteFromExternal(message, options);
		}

		/// <summary>
		/// InternalEventViewLogger calls this static form as its fallback when writing to the event
		/// log fails.
		/// </summary>
		public static void WriteFromExternal(string message, LoggerOptions options)
		{
			Trace.TraceWarning(InternalLoggingConstants.DecoratedWriteExternal(message, options));
		}
	}
}
