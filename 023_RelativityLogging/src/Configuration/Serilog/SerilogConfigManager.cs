using System;
using System.Collections.Generic;
using System.Linq;
using Relativity.Logging.Factory;
using Relativity.Logging.Tools;
using Serilog.Core;
using Serilog.Events;

namespace Relativity.Logging.Configuration.Serilog
{
	/// <summary>
	/// Builds a logger's <see cref="SerilogLogConfiguration"/> from a <see cref="LogConfiguration"/>
	/// and rebuilds it whenever the reader reloads that configuration. Each rule gets its own
	/// instances of the sinks its sink names point at (the routing sink disposes them rule by rule);
	/// a reload replaces them and disposes the old ones, which flushes what they still hold.
	/// </summary>
	public class SerilogConfigManager
	{
		private readonly LoggerOptions _options;
		private readonly LogConfiguration _configuration;
		private readonly SerilogSinkFactory _sinkFactory;
		private readonly object _updateLock = new object();
		private SerilogLogConfiguration _serilogConfiguration;

		public SerilogConfigManager(LoggerOptions options, LogConfiguration configuration)
		{
			this._options = options;
			this._configuration = configuration;
			this._sinkFactory = new SerilogSinkFactory(options);
		}

		public SerilogLogConfiguration GenerateLogConfiguration()
		{
			this._serilogConfiguration = new SerilogLogConfiguration(this._options.Application, this._options.SubSystem, this._options.System);
			this.Update();
			this._configuration.DoUpdate += this.Update;
			return this._serilogConfiguration;
		}

		private void Update()
		{
			lock (this._updateLock)
			{
				List<Sink> sinks = this._configuration.Sinks ?? new List<Sink>();
				var rules = new List<SerilogRule>();
				foreach (Rule rule in this._configuration.Rules ?? new List<Rule>())
				{
					List<ILogEventSink> ruleSinks = sinks
						.Where(s => s != null && rule.Sinks != null && rule.Sinks.Any(name => string.Equals(name, s.Name, StringComparison.OrdinalIgnoreCase)))
						.Select(this.BuildSink)
						.ToList();
					rules.Add(new SerilogRule(rule, ruleSinks));
				}

				List<SerilogRule> oldRules = this._serilogConfiguration.Rules;
				this._serilogConfiguration.Rules = rules;
				this._serilogConfiguration.LoggingEnabled = this._configuration.LoggingEnabled;
				this._serilogConfiguration.LoggingSwitch.MinimumLevel = rules.Count > 0 ? rules.Min(r => r.LoggingLevel) : LogEventLevel.Fatal;

				foreach (ILogEventSink sink in oldRules.SelectMany(r => r.SinkList))
				{
					(sink as IDisposable)?.Dispose();
				}
			}
		}

		private ILogEventSink BuildSink(Sink sink)
		{
			try
			{
				return this._sinkFactory.GetSink(sink);
			}
			catch (Exception e)
			{
				InternalLogger.Write($"Error creating sink {sink.Name}. Sink ignored. {e}", this._options);
				return new global::Relativity.Logging.Sinks.NullSink();
			}
		}
	}
}
