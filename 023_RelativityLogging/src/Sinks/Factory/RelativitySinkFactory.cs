/*
 * Creates the Relativity HTTP sink when the logger options supply an instance URL and a credential
 * in SinkParameters. If anything is missing, of the wrong type or throws, it returns null instead
 * of a sink, and exceptions are sent to the internal logger.
 */
using System;
using System.Net;
using Relativity.Logging.Configuration;
using Relativity.Logging.Tools;
using Serilog.Core;
using Serilog.Sinks.Relativity;

namespace Relativity.Logging.Sinks.Factory
{
	public class RelativitySinkFactory
	{
		private readonly LoggerOptions _options;

		public RelativitySinkFactory(LoggerOptions options)
		{
			_options = options;
		}

		public ILogEventSink GetHttpSink(Configuration.Sink sink)
		{
			// A configuration of any other type yields null rather than an exception.
			if (!(sink is RelativityHttpSinkConfig relativityHttpSinkConfig))
			{
				return null;
			}
			try
			{
				// The `as` casts turn a value of the wrong type into null, so that case is handled
				// by the same check as a missing key.
				Uri uri = _options.SinkParameters.ContainsKey("relativity-http-sink-instance-url") ? (_options.SinkParameters["relativity-http-sink-instance-url"] as Uri) : null;
				NetworkCredential networkCredential = _options.SinkParameters.ContainsKey("relativity-http-sink-credential") ? (_options.SinkParameters["relativity-http-sink-credential"] as NetworkCredential) : null;
				if (uri == null || networkCredential == null)
				{
					return null;
				}
				// The batch size and the wait period in seconds come from the sink configuration.
				// For example, a WaitPeriodSeconds of 2 gives a two-second period.
				return new RelativityHttpSink(uri, networkCredential, _options.System, relativityHttpSinkConfig.BatchSizeLimit, TimeSpan.FromSeconds(relativityHttpSinkConfig.WaitPeriodSeconds));
			}
			catch (Exception arg)
			{
				InternalLogger.Write(string.Format("Failed to create the Relativity HTTP sink. Error: {0}", arg), _options);
				return null;
			}
		}
	}
}
