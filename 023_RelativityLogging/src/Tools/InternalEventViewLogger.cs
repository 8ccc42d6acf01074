using System.Diagnostics;

namespace Relativity.Logging.Tools
{
	internal class InternalEventViewLogger : IInternalLogger
	{
		private string _systemLogName;
		private LoggerOptions _options;
		private EventLog _log;

		public InternalEventViewLogger(LoggerOptions options)
		{
			_options = options;
			// A null options object, or a null System, gives the source name "Logging_System Not
			// Set".
			_systemLogName = string.Format(InternalLoggingConstants.INTERNAL_LOGGING_SOURCE, _options?.System ?? InternalLoggingConstants.SYSTEM_NOT_SET);
			// The source must exist before the EventLog is given it. Creating one usually needs
			// admin rights, so this constructor can throw where the external path would fall back
			// to trace.
			CreateEventSource(_systemLogName);
			_log = new EventLog()
			{
				Source = _systemLogName,
			};
		}

		public void Write(string message)
		{
			Write(message, _options);
		}

		public void Write(string message, LoggerOptions options)
		{
			var formattedMessage = InternalLoggingConstants.DecoratedWrite(message, options);
			_log.WriteEntry(formattedMessage, EventLogEntryType.Warning);
		}

		void IInternalLogger.WriteFromExternal(string message, LoggerOptions options)
		{
			WriteFromExternal(message, options);
		}

		/// <summary>
		/// External sources cannot use the InternalEventViewLogger because the option are not known, so a new one is created
		/// </summary>
		/// <param name="message"></param>
		/// <param name="options"></param>
		public static void WriteFromExternal(string message, LoggerOptions options)
		{
			try
			{
				var source = string.Format(InternalLoggingConstants.EXTERNAL_LOGGING_SOURCE, options?.System ?? InternalLoggingConstants.SYSTEM_NOT_SET);
				// A new source and EventLog are created on each call, because static callers have
				// no instance to hold one.
				CreateEventSource(source);
				EventLog log = new EventLog()
				{
					Source = source
				};

				var formattedMessage = InternalLoggingConstants.DecoratedWriteExternal(message, options);
				log.WriteEntry(formattedMessage, EventLogEntryType.Warning);
			}
			catch
			{
				//If the Eventvwr Logger fails, that means we don't have permission to write to it and must write to the trace log instead
				//There is a high chance of failure for external assemblies
				InternalTraceLogger.WriteFromExternal(message, options);
			}
		}

		private static void CreateEventSource(string systemLogName)
		{
			if (!EventLog.SourceExists(systemLogName))
			{
				EventLog.CreateEventSource(systemLogName, "kCura");
			}
		}
	}
}
