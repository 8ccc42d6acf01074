namespace Relativity.Logging.Factory
{
    using Configuration;
    using Sinks;
    using Sinks.Factory;
    using Serilog.Core;
    using NullSink = Relativity.Logging.Sinks.NullSink;

    /// <summary>
    /// This class handles the creation of the various sinks contained by the log.
    /// </summary>
    public class SerilogSinkFactory
    {
        private LoggerOptions _options;

        /// <summary>
        /// Initializes a new instance of the <see cref="SerilogSinkFactory"/> class.
        /// </summary>
        /// <param name="options">The options for the logger passed in on creation.</param>
        public SerilogSinkFactory(LoggerOptions options)
        {
            this._options = options;
        }

        /// <summary>
        /// Generates the Serilog Sink object.
        /// </summary>
        /// <param name="sink">Our internal representation of the sink.</param>
        /// <returns>An <see cref="ILogEventSink"/>.</returns>
        public ILogEventSink GetSink(Relativity.Logging.Configuration.Sink sink)
        {
            ILogEventSink retVal;

            // Dispatch uses the simple type name, so renaming a config class or moving it to
            // another namespace does not matter, but a subclass with a new name falls to NullSink.
            switch (sink.GetType().Name)
            {
                case "DataGridSinkConfig":
                    retVal = new ElasticsearchSinkFactory().GetElasticsearchSink(sink);
                    break;
                case "FileSinkConfig":
                    retVal = new FileSinkFactory(this._options).GetFileSinkConfig(sink);
                    break;
                case "EddsLogSinkConfig":
                    retVal = new MSSqlServerSinkFactory(this._options).GetEddsLogSinkConfig(sink);
                    break;
                case "SQLSinkConfig":
                    retVal = new MSSqlServerSinkFactory(this._options).GetSQLSinkConfig(sink);
                    break;
                case "LogentriesSinkConfig":
                    retVal = new LogentriesSinkFactory().GetLogentriesSinkConfig(sink);
                    break;
                case "RelativityHttpSinkConfig":
                    // These factories can return null; the null is replaced by a NullSink so every
                    // rule gets a usable sink.
                    retVal = new RelativitySinkFactory(this._options).GetHttpSink(sink) ?? new NullSink();
                    break;
                case "SeqSinkConfig":
                    retVal = new SeqSinkFactory(this._options).GetSeqSink(sink) ?? new NullSink();
                    break;
                case "TcpSinkConfig":
                    retVal = new TcpSinkFactory().GetTcpSinkConfig(sink);
                    break;
                case "SplunkSinkConfig":
                    retVal = new SplunkSinkFactory().GetSplunkSinkConfig(sink);
                    break;
                case "MemorySinkConfig":
                    retVal = new MemorySinkFactory().GetMemorySink();
                    break;
                default:
                    retVal = new NullSink();
                    break;
            }

            return retVal;
        }
    }
}
