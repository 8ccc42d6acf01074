namespace Relativity.Logging
{
	/// <summary>
	/// Where the logging framework writes its own messages (setup failures, unreadable config):
	/// the event viewer, the trace, or one that the caller hands to LogFactory.
	/// </summary>
	public interface IInternalLogger
	{
		void Write(string message);

		void Write(string message, LoggerOptions options);

		void WriteFromExternal(string message, LoggerOptions options);
	}
}
