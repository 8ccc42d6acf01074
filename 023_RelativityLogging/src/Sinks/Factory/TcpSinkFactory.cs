namespace Relativity.Logging.Sinks.Factory
{
    using System;
    using System.Linq;
    using System.Net;
    using Relativity.Logging.Configuration;
    using Relativity.Logging.Tools;
    using Serilog.Core;
    using Serilog.Formatting.Json;

    /// <summary>
    /// Class used to create generic TCP sinks using Serilog based on given options.
    /// </summary>
    public class TcpSinkFactory
    {
        private static readonly int _BATCH_POSTING_LIMIT = 50;
        private static readonly TimeSpan _DEFAULT_PERIOD = TimeSpan.FromSeconds(2);

        /// <summary>
        /// Returns the configuration of a TCP sink object.
        /// </summary>
        /// <param name="sink">Our internal representation of the sink.</param>
        /// <returns>A Serilog TCP Sink.</returns>
        public ILogEventSink GetTcpSinkConfig(Relativity.Logging.Configuration.Sink sink)
        {
            // Like the Splunk factory, this expects a TcpSinkConfig; any other sink type makes
            // config null and the constructor call throws.
            var config = sink as TcpSinkConfig;
            
            return new TcpSink(
                new TcpSinkConnectionInfo(ConvertHostToIP(config.Host), config.Port),
                new JsonFormatter(renderMessage: true),
                _BATCH_POSTING_LIMIT,
                _DEFAULT_PERIOD,
                InternalLogger.Instance());
        }

        /// <summary>
        /// Resolves a host name to its first DNS address. It returns the host unchanged when lookup
        /// yields nothing or throws, so a failing DNS never blocks sink creation.
        /// </summary>
        internal static string ConvertHostToIP(string host)
        {
            string ip = host;
            try
            {
                var address = Dns.GetHostAddresses(host).FirstOrDefault();
                ip = address?.ToString() ?? host;
            }
            catch (Exception e)
            {
                // HACK: if we can't get to the IP, we pass along the original value in hopes that it's just a false positive for "cannot find host" message
                InternalLogger.Write("Issue converting TCP host to an IP address. \r\n Exception Message: " + e.Message);
            }

            return ip;
        }
    }
}
