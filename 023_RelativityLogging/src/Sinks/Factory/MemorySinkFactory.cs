/*
 * Returns a new in-memory sink each time it is called.
 */
using Serilog.Core;

namespace Relativity.Logging.Sinks.Factory
{
	internal class MemorySinkFactory
	{
		public ILogEventSink GetMemorySink()
		{
			return new MemorySink();
		}
	}
}
