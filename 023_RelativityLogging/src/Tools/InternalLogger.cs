namespace Relativity.Logging.Tools
{
	/// <summary>
	/// Holds one process-wide internal logger. Until Initialize is called, Write does nothing,
	/// while WriteFromExternal still goes to the event log.
	/// </summary>
	public class InternalLogger
	{
		private static IInternalLogger _internalLogger;

		/// <summary>
		/// Internal logging should be created before the first log;
		/// This will config the internal logging to log where preferred
		/// </summary>
		/// <param name="internalLogger"></param>
		public static void Initialize(IInternalLogger internalLogger)
		{
			//should ignore subset classes (only set this once)
			if (_internalLogger is null)
			{
				_internalLogger = internalLogger;
			}
		}

		internal static void Write(string message)
		{
			_internalLogger?.Write(message);
		}

		internal static void Write(string message, LoggerOptions options)
		{
			_internalLogger?.Write(message, options);
		}

		/// <summary>
		/// This is used outside the assembly (i.e. by kepler)
		/// </summary>
		/// <param name="message"></param>
		/// <param name="options"></param>
		public static void WriteFromExternal(string message, LoggerOptions options)
		{
			//If the _internalLogger is null because internal logging was not configured, revert back to Event View
			if (!(_internalLogger is null))
			{
				_internalLogger.WriteFromExternal(message, options);
			}
			else
			{
				InternalEventViewLogger.WriteFromExternal(message, options);
			}
		}

		internal static IInternalLogger Instance()
		{
			return _internalLogger;
		}
	}
}
