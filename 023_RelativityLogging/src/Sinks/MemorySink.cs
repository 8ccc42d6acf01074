using System;
using Serilog.Core;
using Serilog.Events;
using System.Collections.Generic;

namespace Relativity.Logging.Sinks
{
	/// <summary>
	/// This was built for the purposes of testing.
	/// </summary>
	public class MemorySink : ILogEventSink, IDisposable
	{
		/// <summary>
		/// Static and shared by every MemorySink instance. The list is not synchronised, so tests
		/// should call ClearList between runs.
		/// </summary>
		public static List<LogEvent> MemoryLogList = new List<LogEvent>();

		public void Emit(LogEvent logEvent)
		{
			MemoryLogList.Add(logEvent);
		}

		public static void ClearList()
		{
			MemoryLogList.Clear();
		}

		public void Dispose() { }
	}
}
