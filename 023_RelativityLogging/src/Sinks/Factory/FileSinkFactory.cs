/*
 * Wraps a file sink configuration in a SharedFileSink that writes events as JSON lines, 100 per
 * batch, every five seconds.
 */
using Relativity.Logging.Configuration;
using Relativity.Logging.Sinks.IOFile;
using Serilog.Core;
using Serilog.Formatting;
using Serilog.Formatting.Json;

namespace Relativity.Logging.Sinks.Factory
{
	public class FileSinkFactory
	{
		private LoggerOptions _options;

		public FileSinkFactory(LoggerOptions options)
		{
			_options = options;
		}

		public ILogEventSink GetFileSinkConfig(Configuration.Sink sink)
		{
			FileSinkConfig fileConfig = sink as FileSinkConfig;
			// The JsonFormatter arguments keep the default newline delimiter and render the
			// message text into each JSON line.
			return new SharedFileSink(fileConfig, _options, new JsonFormatter(null, true, null), 100, SharedFileSink.DefaultPeriod);
		}
	}
}
