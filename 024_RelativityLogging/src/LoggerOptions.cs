/*
 * Carries logger settings: identifying strings, connection string, configuration path, and named
 * sink parameters written through AddSinkParameter and read internally through a read-only view.
 */
using System;
using System.Collections.Generic;

namespace Relativity.Logging
{
	/// <summary>
	/// Options for configuring a logger for use.
	/// </summary>
	[Serializable]
	public class LoggerOptions
	{
		/// <summary>
		/// Read from the environment on each access, not stored.
		/// </summary>
		internal string MachineName => Environment.MachineName;
		private readonly Dictionary<string, object> _sinkParameters = new Dictionary<string, object>();
		internal IReadOnlyDictionary<string, object> SinkParameters => _sinkParameters;
		public string Application;
		public string ConfigurationFileLocation;
		public string ConnectionString;
		public string SubSystem;
		public string System;

		public LoggerOptions()
		{
			Application = string.Empty;
			ConfigurationFileLocation = string.Empty;
			ConnectionString = string.Empty;
			SubSystem = string.Empty;
			System = string.Empty;
		}

		public void AddSinkParameter(string name, object value)
		{
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			// A repeated name overwrites the earlier value.
			_sinkParameters[name] = value;
		}

		/// <summary>
		/// Shallow copy: the clone shares the same sink-parameter dictionary, so adding to either
		/// affects both.
		/// </summary>
		public LoggerOptions Clone() => (LoggerOptions) MemberwiseClone();
	}
}
