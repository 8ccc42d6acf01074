namespace Relativity.Logging.Sinks.Factory
{
    using System;
    using Relativity.Logging.Configuration;
    using Serilog.Core;
    using Serilog.Sinks.Splunk;

    /// <summary>
    /// Class used to create Splunk sinks for Serilog based on given options.
    /// </summary>
    public class SplunkSinkFactory
    {
        private static readonly int _BATCH_POSTING_LIMIT = 100;
        private static readonly int _DEFAULT_PERIOD = 5;
        /// <summary>
        /// Path appended to the collector URL; the trailing slash is trimmed below so the two join
        /// cleanly.
        /// </summary>
        private static readonly string _URI_PATH = "services/collector/raw";

        /// <summary>
        /// Returns the configuration of a Splunk sink object.
        /// </summary>
        /// <param name="sink">Our internal representation of the sink.</param>
        /// <returns>A Serilog SplunkSink.</returns>
        public ILogEventSink GetSplunkSinkConfig(Relativity.Logging.Configuration.Sink sink)
        {
            // The cast assumes the caller only passes a SplunkSinkConfig; any other type makes
            // config null and the next line throws.
            var config = sink as SplunkSinkConfig;

            // Events are posted every 5 seconds in batches of up to 100, as JSON with the rendered
            // message included.
            var sinkInstance = new EventCollectorSink(
                config.CollectorUrl.TrimEnd('/'),
                config.HecToken,
                _URI_PATH,
                _DEFAULT_PERIOD,
                _BATCH_POSTING_LIMIT,
                new global::Serilog.Formatting.Json.JsonFormatter(renderMessage: true),
                null);

            return sinkInstance;
        }
    }
}
