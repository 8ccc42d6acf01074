/*
 * Process-wide settable logger that holds a NullLogger until it is replaced.
 */
namespace Relativity.Logging
{
	public static class Log
	{
		static Log()
		{
			Logger = new NullLogger();
		}

		public static ILog Logger { get; set; }
	}
}
