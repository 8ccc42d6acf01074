using System.Collections.Generic;
using Serilog.Core;
using Serilog.Events;

namespace Relativity.Logging.Configuration.Serilog
{
	/// <summary>
	/// A <see cref="Rule"/> with its sinks built: it takes an event whose System, SubSystem and
	/// Application properties match the rule, at its level or above.
	/// </summary>
	public class SerilogRule
	{
		private readonly Rule _rule;

		public SerilogRule(Rule rule, List<ILogEventSink> sinkList)
		{
			this._rule = rule;
			this.LoggingLevel = (LogEventLevel)rule.LoggingLevel;
			this.SinkList = sinkList;
		}

		public LogEventLevel LoggingLevel { get; }

		public List<ILogEventSink> SinkList { get; }

		/// <summary>
		/// Matches the event's own System, SubSystem and Application (set by the logger's
		/// enrichers or a ForContext call) the way the rule matches logger options.
		/// </summary>
		public bool ValidateRule(LogEvent logEvent)
		{
			var eventOptions = new LoggerOptions
			{
				System = PropertyText(logEvent, "System"),
				SubSystem = PropertyText(logEvent, "SubSystem"),
				Application = PropertyText(logEvent, "Application")
			};
			return this._rule.CompareRuleToOptions(eventOptions);
		}

		private static string PropertyText(LogEvent logEvent, string name)
		{
			return logEvent.Properties.TryGetValue(name, out LogEventPropertyValue value) && value is ScalarValue scalar
				? scalar.Value?.ToString() ?? string.Empty
				: string.Empty;
		}
	}
}
