/*
 * Loads an XML logging configuration file into an XmlDocument and answers queries against it: sink
 * definitions, rules, per-application configuration entries, the enabled flag, the polling
 * interval and the master logging setting. ReadFile must succeed before the Get methods return
 * content; until then `_xml` is an empty document, so node lookups find nothing and the lists come
 * back empty. If new text is empty or malformed, the previously loaded document stays in place. An
 * element that fails to parse is reported through InternalLogger. A failed sink becomes a
 * NullSink, and a failed rule or configuration entry is skipped. File reads run inside a lock
 * keyed on the config path.
 */
using Relativity.Logging.Configuration;
using Relativity.Logging.Configuration.Sinks;
using Relativity.Logging.Tools;
using Relativity.Logging.Tools.Extensions;
using Relativity.Logging.Tools.FileLock;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace Relativity.Logging
{
	/// <summary>
	/// Reads a Relativity logging config file and 
	/// returns the list of sinks and rules.
	/// </summary>
	public class ConfigFileReader : MarshalByRefObject, IReadFile, IReadConfigurationParts, IDisposable
	{
		/// <summary>
		///     Reads all sinks from config file
		/// </summary>
		/// <returns> All sinks with configurations according to config file </returns>
		public List<Sink> GetAllSinks()
		{
			List<Sink> sinks = new List<Sink>();

			var sinksNode = SinksNode();
			this.ParseSinksNode(sinksNode, sinks);

			return sinks;
		}

		public void ParseSinksNode(XmlNode sinksNode, List<Sink> sinks)
		{
			// A null node or a non-element node leaves the list unchanged. Every child, including
			// comment nodes, adds one entry, because ParseSink never returns null.
			if (sinksNode is XmlElement element)
			{
				foreach (XmlNode sinkNode in element.ChildNodes)
				{
					sinks.Add(this.ParseSink(sinkNode));
				}
			}
		}

		public Sink ParseSink(XmlNode sinkNode)
		{
			// Starting as NullSink means an unrecognized element name, or any exception while
			// reading attributes, still returns a placeholder instead of null.
			Sink config = new NullSink();
			// Stays "Unknown" in the error message when the failure happens before the name
			// attribute is read.
			string name = "Unknown";
			try
			{
				// Lowercasing lets "FileSink" and "filesink" match the same case.
				string sinkType = sinkNode.Name.ToLower();

				switch (sinkType)
				{
					case "filesink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						string logFileLocation = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.LOG_FILE_LOCATION, true);
						// A missing or non-numeric size falls back to 1000, e.g. "abc" -> 1000.
						// Zero and negative numbers parse and are kept.
						if (!int.TryParse(sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.MAX_FILE_SIZE_IN_MB, false), out int maxFileSizeInMB))
							maxFileSizeInMB = 1000;
						config = new FileSinkConfig(name, logFileLocation, maxFileSizeInMB);
						break;

					case "eddslogsink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						config = new EddsLogSinkConfig(name);
						break;

					case "sqlsink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						string connectionString = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.CONNECTION_STRING, true);
						string tableName = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.TABLE_NAME, true);
						config = new SQLSinkConfig(name, connectionString, tableName);
						break;

					case "datagridsink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						// The Uri constructor throws on a malformed endpoint; the catch below then
						// returns NullSink.
						var datagridEndpointUri = new Uri(sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.DATA_GRID_END_POINT, true));
						config = new DataGridSinkConfig(name, datagridEndpointUri);
						break;

					case "logentriessink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						var token = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.LOGENTRIES_TOKEN, true);
						config = new LogentriesSinkConfig(name, token);
						break;

					case "relativityhttpsink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						// A batch size or wait period that fails to parse falls back to 1000
						// entries and 60 seconds respectively.
						if (!int.TryParse(
							sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.PERIODIC_BATCHING_BATCHSIZE_LIMIT, true),
							out int batchSizeLimit))
						{
							batchSizeLimit = 1000;
						}

						if (!int.TryParse(
							sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.PERIODIC_BATCHING_WAIT_PERIOD_SECONDS, true),
							out int periodSeconds))
						{
							periodSeconds = 60;
						}

						config = new RelativityHttpSinkConfig(name, batchSizeLimit, periodSeconds);
						break;

					case "seqsink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						if (!int.TryParse(
							sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.PERIODIC_BATCHING_BATCHSIZE_LIMIT, true),
							out int limit))
						{
							limit = 1000;
						}

						if (!int.TryParse(
							sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.PERIODIC_BATCHING_WAIT_PERIOD_SECONDS, true),
							out int seconds))
						{
							seconds = 60;
						}

						config = new SeqSinkConfig(name, limit, seconds);
						break;

					case "tcpsink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						var host = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.TCP_HOST, true);
						var port = 0;
						// A failed parse leaves the port at 0, because TryParse sets its out value
						// to 0 on failure.
						int.TryParse(sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.TCP_PORT, true), out port);
						config = new TcpSinkConfig(name, host, port);
						break;

					case "splunksink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						string splunkCollectorUrl = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.SPLUNK_COLLECTOR_URL, true);
						string splunkCollectorToken = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.SPLUNK_COLLECTOR_HEC_TOKEN, true);

						config = new SplunkSinkConfig(name, splunkCollectorUrl, splunkCollectorToken);
						break;

					case "memorysink":
						name = sinkNode.CaseInsensitiveAttributeValue(ConfigConstants.NAME, true);
						config = new MemorySinkConfig(name);
						break;

					default:
						break;
				}
			}
			catch
			{
				// The sink is still returned, as whatever config held when the exception occurred,
				// and the caller adds it to the list.
				InternalLogger.Write($"Error reading sink {name}. Sink ignored.", this._options);
			}

			return config;
		}

		/// <summary>
		///     Reads all rules from config file
		/// </summary>
		/// <returns> Returns a list of all rules defined in the config</returns>
		public List<Rule> GetAllRules()
		{
			List<Rule> rules = new List<Rule>();

			var rulesNode = RulesNode();

			this.ParseRuleNodeForRules(rulesNode, rules);

			return rules;
		}

		public void ParseRuleNodeForRules(XmlNode rulesNode, List<Rule> rules)
		{
			// Unlike sinks, null results from ParseRule are dropped, so malformed rules vanish
			// from the list.
			if (rulesNode is XmlElement element)
			{
				foreach (XmlNode ruleNode in element.ChildNodes)
				{
					var newRules = this.ParseRule(ruleNode);
					if (newRules != null)
					{
						rules.Add(newRules);
					}
				}
			}
		}

		public Rule ParseRule(XmlNode ruleNode)
		{
			Rule rule = null;
			// Nodes without attributes, such as comments, return null and are skipped by the
			// caller.
			if (ruleNode.Attributes != null && ruleNode.Attributes.Count > 0)
			{
				try
				{
					// The machine comes from the running host, not from the file, so each rule is
					// bound to the current machine.
					var machine = Environment.MachineName;
					var system = ruleNode.CaseInsensitiveAttributeValue(ConfigConstants.SYSTEM, true);
					var subsystem = ruleNode.CaseInsensitiveAttributeValue(ConfigConstants.SUB_SYSTEM, true);
					var application = ruleNode.CaseInsensitiveAttributeValue(ConfigConstants.APPLICATION, true);
					// Enum.Parse here is case-sensitive and throws on an unknown level name, which
					// drops the whole rule.
					var loggingLevel = (LoggingLevel)Enum.Parse(typeof(LoggingLevel),
						ruleNode.CaseInsensitiveAttributeValue(ConfigConstants.LOGGING_LEVEL, true));
					// e.g. "File1;Sql1" -> ["File1","Sql1"]. A trailing ';' adds an empty sink
					// name.
					var sinks = ruleNode.CaseInsensitiveAttributeValue(ConfigConstants.SINK, true).Split(';').ToList();
					rule = new Rule(machine, system, subsystem, application, sinks, loggingLevel);
				}
				catch
				{
					InternalLogger.Write($"Error Parsing Rule {ruleNode.Name}.", this._options);
				}
			}

			return rule;
		}

		#region Configuration Modes

		/// <summary>
		///     Reads all configurations from config file
		/// </summary>
		/// <returns> Returns a list of all configurations defined in the config</returns>
		public List<Configuration.Configuration> GetAllConfigurations()
		{
			List<Configuration.Configuration> configurations = new List<Configuration.Configuration>();

			XmlNode configNode = ConfigNode();

			this.ParseRuleNodeForConfiguration(configNode, configurations);

			return configurations;
		}

		public void ParseRuleNodeForConfiguration(XmlNode configNode, List<Configuration.Configuration> configurations)
		{
			if (configNode is XmlElement element)
			{
				foreach (XmlNode configInstance in element.ChildNodes)
				{
					Configuration.Configuration newConfigInstance = this.ParseConfig(configInstance);
					if (newConfigInstance != null)
					{
						configurations.Add(newConfigInstance);
					}
				}
			}
		}

		public Configuration.Configuration ParseConfig(XmlNode configNode)
		{
			Configuration.Configuration config = null;
			// Same attribute guard as ParseRule: comments and bare elements yield null and are
			// skipped.
			if (configNode.Attributes != null && configNode.Attributes.Count > 0)
			{
				try
				{
					string machine = Environment.MachineName;
					string system = configNode.CaseInsensitiveAttributeValue(ConfigConstants.SYSTEM, true);
					string subsystem = configNode.CaseInsensitiveAttributeValue(ConfigConstants.SUB_SYSTEM, true);
					string application = configNode.CaseInsensitiveAttributeValue(ConfigConstants.APPLICATION, true);
					// Convert.ToBoolean accepts "true" or "False" in any letter case. Other text
					// throws, and the entry is dropped.
					bool configuringlogsEnabled = Convert.ToBoolean(configNode.CaseInsensitiveAttributeValue(ConfigConstants.LOGGING_ENABLED, true));
					int configuringlogsIntervalInMinutes = Convert.ToInt32(configNode.CaseInsensitiveAttributeValue(ConfigConstants.POLLING_INTERVAL, true));

					config = new Configuration.Configuration(machine, system, subsystem, application, configuringlogsEnabled, configuringlogsIntervalInMinutes);
				}
				catch
				{
					InternalLogger.Write($"Error Parsing Rule {configNode.Name}.", this._options);
				}
			}

			return config;
		}
		#endregion

		#region private Object
		private static readonly string _INVALID_POLLING_INTERVAL_ATTRIBUTE = "The Rules node attribute 'pollingInterval' is corrupted or missing. Using 30.";
		private string _configFilePath = string.Empty;
		private LoggerOptions _options;
		private LoggingMutex _fileLock;
		public static ConfigFileReader Instance { get; set; }
		/// <summary>
		/// Starts as an empty document, so every query made before a successful ReadFile finds no
		/// nodes.
		/// </summary>
		private XmlDocument _xml;
		#endregion
		#region constructor
		public ConfigFileReader(LoggerOptions options)
		{
			this._xml = new XmlDocument();
			this._options = options;
			this._configFilePath = options.ConfigurationFileLocation;

			if (ConfigFileValidator.ValidateConfigExists(this._configFilePath))
			{
				// The lock is created only if the file existed at construction. Otherwise ReadFile
				// never reads, and a file added later is ignored by this instance.
				this._fileLock = new LoggingMutex(_configFilePath);
			}
		}
		#endregion

		#region public methods

		public void ReadFile()
		{
			var configXml = string.Empty;
			// With no lock, the lambda never runs, configXml stays empty and LoadXml keeps the
			// previous document. The lambda's bool result is handed back to UseLock.
			this._fileLock?.UseLock(() =>
			{
				bool opened = false;
				int retries = 3;
				Exception lastException = null;
				// Up to three attempts. A read that is empty or ends in three NUL characters
				// counts as incomplete and is retried.
				while (retries > 0 && (string.IsNullOrEmpty(configXml) || configXml.EndsWith("\0\0\0")))
				{
					if (ConfigFileValidator.ValidateConfigExists(this._configFilePath))
					{
						try
						{
							using StreamReader sr = new StreamReader(File.Open(this._configFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite));
							configXml = sr.ReadToEnd();
							sr.Close();
							opened = true;
						}
						catch (Exception e)
						{
							lastException = e;
						}
					}
					else
					{
						// A file missing on the final attempt counts as opened, which suppresses
						// the failure message below.
						if (retries == 1) opened = true;
					}

					retries--;
				}

				// Logs only when a read threw and no attempt succeeded.
				if (lastException != null && !opened)
				{
					InternalLogger.Write($"Configuration file was found but failed to open and read. \n Exception: \n {lastException.Message}", this._options);
				}

				return opened;
			});

			this.LoadXml(configXml);
		}

		public void LoadXml(string fileData)
		{
			var xml = new XmlDocument();
			try
			{
				// Parsing into a fresh document and assigning it only on success keeps the old
				// `_xml` when fileData is empty or malformed.
				xml.LoadXml(fileData);
				this._xml = xml;
			}
			catch (Exception)
			{
				InternalLogger.Write($"Invalid XML. The configuration is not able to be read. Reverting to previous configuration if it existed.", this._options);
			}
		}

		public void Dispose()
		{
			// The lock is null when the file was absent at construction.
			this._fileLock?.Dispose(true);
		}

		public bool GetEnabled()
		{
			var enabled = false;
			try
			{
				var rules = (this.RulesNode() as XmlElement);
				// A missing attribute yields "", which Boolean.Parse rejects, and a missing Rules
				// node throws NullReferenceException. In both cases the catch leaves logging
				// disabled.
				enabled = Boolean.Parse(rules.GetAttribute(ConfigConstants.ENABLED));
			}
			catch
			{
				InternalLogger.Write($"The Rules node attribute 'enabled' is corrupted or missing. Logging Disabled.", this._options);
			}

			return enabled;
		}
		#endregion

		#region XML Parsing

		/// <summary>
		///     Reads main node configuration element
		/// </summary>
		/// <returns> Xml node with main configuration element </returns>
		XmlNode MainNode()
		{
			// Returns null when the node is absent. Callers depend on the XmlElement type test or
			// on catching the resulting exception.
			return this._xml.SelectSingleNode(ConfigConstants.MAIN_NODE);
		}

		/// <summary>
		///     Reads rules node configuration element
		/// </summary>
		/// <returns> Xml node with rules configuration element </returns>
		XmlNode RulesNode()
		{
			return this._xml.SelectSingleNode(ConfigConstants.RULES_NODE);
		}

		/// <summary>
		///     Reads sinks node configuration element
		/// </summary>
		/// <returns> Xml node with sinks configuration element </returns>
		XmlNode SinksNode()
		{
			return this._xml.SelectSingleNode(ConfigConstants.SINKS_NODE);
		}

		/// <summary>
		///     Reads configuration node element
		/// </summary>
		/// <returns> Xml node with configuration element </returns>
		XmlNode ConfigNode()
		{
			return this._xml.SelectSingleNode(ConfigConstants.CONFIGURATION_NODE);
		}

		public int GetPollingInterval()
		{
			var pollInterval = 30;
			try
			{
				var rules = (this.RulesNode() as XmlElement);
				string pollValue = rules.GetAttribute(ConfigConstants.POLLING_INTERVAL);

				// A missing attribute gives an empty string, so the result is 30 with nothing
				// logged.
				if (!string.IsNullOrEmpty(pollValue))
				{
					// Values at or below 30 are raised to 30: "10" -> 30, "45" -> 45. Non-numeric
					// text throws into the catch, and the result stays 30.
					pollInterval = (Int32.Parse(pollValue) <= 30) ? 30 : Int32.Parse(pollValue);
				}
			}
			catch
			{
				InternalLogger.Write(_INVALID_POLLING_INTERVAL_ATTRIBUTE, this._options);
			}

			return pollInterval;
		}

		public MasterLoggingConfiguration LoggingSetting
		{
			get
			{
				MasterLoggingConfiguration result = MasterLoggingConfiguration.Unknown;
				try
				{
					var main = (this.MainNode() as XmlElement);
					// Parsing is case-sensitive. An unparsable value leaves Unknown with nothing
					// logged, while a missing main node throws into the catch.
					if (Enum.TryParse(main.GetAttribute(ConfigConstants.MASTER_LOGGING_CONFIGURATION), false, out MasterLoggingConfiguration config))
						result = config;
				}
				catch
				{
					InternalLogger.Write("The node kCuraLogging attribute masterLoggingConfiguration is missing or malformed.", this._options);
				}

				return result;
			}
		}
		#endregion
	}
}
