using System;
using Serilog.Core;
using Serilog.Events;

namespace Relativity.Logging.Sinks
{
	/// <summary>
	/// This was built for the purposes of testing.
	/// </summary>
	public class NullSink : ILogEventSink, IDisposable
	{
		/// <summary>
		/// Drops every event. Dispose does nothing, since there is nothing to release.
		/// </summary>
		public void Emit(LogEvent logEvent)
		{
			//We are not logging anything to this sink
		}

		public void Dispose() { }
	}
}
