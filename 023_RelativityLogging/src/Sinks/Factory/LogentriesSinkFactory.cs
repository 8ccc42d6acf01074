/*
 * Creates a batching Logentries sink from the token in a Logentries sink configuration. It uses
 * fixed settings: SSL, batches of up to 50 events, and a two-second flush period.
 */
using System;
using Relativity.Logging.Configuration;
using Serilog.Core;
using Serilog.Formatting.Json;
using Serilog.Sinks.Logentries;

namespace Relativity.Logging.Sinks.Factory
{
	public class LogentriesSinkFactory
	{
		private static readonly int _BATCH_POSTING_LIMIT = 50;

		private static readonly TimeSpan _DEFAULT_PERIOD = TimeSpan.FromSeconds(2.0);

		private static readonly bool _USE_SSL = true;

		public ILogEventSink GetLogentriesSinkConfig(Configuration.Sink sink)
		{
			LogentriesSinkConfig obj = sink as LogentriesSinkConfig;
			// The sink must be a LogentriesSinkConfig. Otherwise the cast gives null and reading
			// the token throws.
			return new LogentriesSink(new JsonFormatter(null, true, null), obj.LogentriesToken, _USE_SSL, _BATCH_POSTING_LIMIT, _DEFAULT_PERIOD);
		}
	}
}
