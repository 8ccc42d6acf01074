/*
 * Builds a Seq sink by reflection from a SeqSinkConfig plus a server URL and API key taken from
 * the logger options' SinkParameters. It returns null when the sink is not a SeqSinkConfig, when
 * no URL is present, or when creation fails. SerilogSinkFactory then substitutes a NullSink.
 */
namespace Relativity.Logging.Sinks.Factory
{
    using System;
    using Relativity.Logging.Configuration;
    using Relativity.Logging.Tools;
    using Serilog;
    using Serilog.Core;
    using Serilog.Events;
    using Serilog.Sinks.PeriodicBatching;

    /// <summary>
    /// Class used to create Seq sinks for Serilog based on given options.
    /// </summary>
    public class SeqSinkFactory
    {
        /// <summary>
        /// Passed as the last constructor argument to the reflected Seq sink.
        /// </summary>
        private static readonly int _QUEUE_SIZE_LIMIT = 100000;

        private readonly LoggerOptions _options;

        /// <summary>
        /// Initializes a new instance of the <see cref="SeqSinkFactory"/> class.
        /// </summary>
        /// <param name="options">The options for the logger passed in on creation.</param>
        public SeqSinkFactory(LoggerOptions options)
        {
            this._options = options;
        }

        /// <summary>
        /// Returns the configuration of a Seq sink object.
        /// </summary>
        /// <param name="sink">Our internal representation of the sink.</param>
        /// <returns>A Serilog SeqSink.</returns>
        public ILogEventSink GetSeqSink(Relativity.Logging.Configuration.Sink sink)
        {
            SeqSinkConfig config = sink as SeqSinkConfig;
            if (config == null)
            {
                return null;
            }

            try
            {
                // The stored value must be a Uri instance. A missing key, or a value of another
                // type such as a string, yields null through the "as" cast, and the method returns
                // null. The API key may be null.
                Uri seqServerUrl = this._options.SinkParameters.ContainsKey("seq-sink-server-url")
                    ? this._options.SinkParameters["seq-sink-server-url"] as Uri
                    : null;
                string seqApiKey = this._options.SinkParameters.ContainsKey("seq-sink-api-key")
                    ? this._options.SinkParameters["seq-sink-api-key"] as string
                    : null;
                if (seqServerUrl == null)
                {
                    return null;
                }

                // The sink type is looked up by its full name in the Seq sink assembly, and
                // non-public constructors are allowed. If the type is absent, CreateInstance
                // receives null and throws, which the catch below handles.
                var seqSink = typeof(SeqLoggerConfigurationExtensions).Assembly.GetType("Serilog.Sinks.Seq.SeqSink");
                int batchSizeLimit = config.BatchSizeLimit;;
                // For example, WaitPeriodSeconds of 60 becomes a one-minute batching period.
                var period = TimeSpan.FromSeconds(config.WaitPeriodSeconds);

                // The arguments bind to a constructor by position and type. If no constructor
                // matches, a MissingMethodException is thrown and caught below, so the method
                // returns null.
                var sinkInstance = Activator.CreateInstance(
                                        seqSink,
                                        System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public |
                                        System.Reflection.BindingFlags.NonPublic,
                                        null,
                                        new object[]
                                            {
                                                seqServerUrl.ToString(),
                                                seqApiKey,
                                                batchSizeLimit,
                                                period,
                                                null,
                                                null,
                                                null, 
                                                false, 
                                                _QUEUE_SIZE_LIMIT
                                            },
                                        null);

                return sinkInstance as ILogEventSink;
            }
            catch (Exception e)
            {
                // The full exception is logged through the internal logger with the options, and
                // null is returned.
                InternalLogger.Write($"Failed to create the SEQ sink. Error: {e}", this._options);
                return null;
            }
        }
    }
}
