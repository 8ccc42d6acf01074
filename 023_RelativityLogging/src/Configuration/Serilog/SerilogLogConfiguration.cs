using System.Collections.Generic;
using Serilog.Core;

namespace Relativity.Logging.Configuration.Serilog
{
	/// <summary>
	/// The live form of a <see cref="LogConfiguration"/> that one logger runs on: its rules with
	/// their built sinks, the level switch and the enabled flag. A reload replaces these in place,
	/// so the logger and its routing sink see the new ones.
	/// </summary>
	public class SerilogLogConfiguration
	{
		public SerilogLogConfiguration(string application, string subSystem, string system)
		{
			this.Application = application;
			this.SubSystem = subSystem;
			this.System = system;
			this.LoggingSwitch = new LoggingLevelSwitch();
			this.Rules = new List<SerilogRule>();
		}

		public string Application { get; }

		public string SubSystem { get; }

		public string System { get; }

		public bool LoggingEnabled { get; internal set; }

		/// <summary>
		/// Held at the lowest level of the rules, so events below every rule are dropped early.
		/// </summary>
		public LoggingLevelSwitch LoggingSwitch { get; }

		public List<SerilogRule> Rules { get; internal set; }
	}
}
