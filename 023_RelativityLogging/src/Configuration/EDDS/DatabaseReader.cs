/*
 * Loads logging rules, sinks and configuration rows from an EDDSLogging SQL database and keeps
 * them current by polling. The constructor first points the connection string at the EDDSLogging
 * catalog. If that works, it tests the connection, reads all three tables when healthy, and arms a
 * one-shot timer. Each tick re-tests the connection and compares the Tracker table's LastUpdated
 * value with the last one seen, rereading only on change, then rearms the timer. The public
 * getters hand out the lists from the latest read, and stay null until a read succeeds.
 */
using Relativity.Logging.Tools;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Threading;

namespace Relativity.Logging.Configuration.EDDS
{
	/// <summary>
	/// Deriving from MarshalByRefObject lets other AppDomains use an instance by reference rather
	/// than by copy.
	/// </summary>
	public class DatabaseReader : MarshalByRefObject, IReadDatabase, IReadConfigurationParts
	{
		private LoggerOptions _options;
		/// <summary>
		/// Starts at DateTime's default, so the first tick that sees a non-null Tracker date counts
		/// it as a change and rereads, even right after the constructor's read.
		/// </summary>
		private DateTime _lastUpdated;
		private ICreateSinks _sinkFactory;
		/// <summary>
		/// Built only after the catalog rewrite and used by ReadDatabase; TestConnection and
		/// DatabaseUpdated each build their own context instead.
		/// </summary>
		private kCura.Data.RowDataGateway.Context _context;

		private Timer _timer;
		/// <summary>
		/// Seconds until the next tick; after each read it is raised to at least 30.
		/// </summary>
		private int _pollingInterval;

		private List<Rule> _rules;
		private List<Sink> _sinks;
		private List<Configuration> _configurations;
		public static DatabaseReader Instance { get; set; }

		public DatabaseReader(LoggerOptions options) : this(options, new SinkJSONFactory(), 30) { }
		public DatabaseReader(LoggerOptions options, int pollingInterval) : this(options, new SinkJSONFactory(), pollingInterval) { }
		public DatabaseReader(LoggerOptions options, ICreateSinks sinkFactory) : this(options, sinkFactory, 30) { }
		/// <summary>
		/// EnsureEDDSLogging must run before the context is created, because it rewrites
		/// _options.ConnectionString. If the string cannot be parsed, no context or timer is
		/// created and the lists stay null.
		/// </summary>
		public DatabaseReader(LoggerOptions options, ICreateSinks sinkFactory, int pollingInterval)
		{
			_options = options;
			_sinkFactory = sinkFactory;
			// No due time is given here, so the timer stays idle until SetTimer arms it.
			_timer = new Timer(OnTimerCallback);
			_pollingInterval = pollingInterval;

			if (EnsureEDDSLogging())
			{
				_context = new kCura.Data.RowDataGateway.Context(_options.ConnectionString);
				TestConnection();
				if (IsConnectionHealthy)
				{
					ReadDatabase();
				}
				SetTimer();
			}
			
		}

		public bool IsConnectionHealthy { private set; get; }
		/// <summary>
		/// Any exception while connecting is logged and swallowed, leaving IsConnectionHealthy
		/// false so callers skip reading.
		/// </summary>
		private void TestConnection()
		{
			var isConnectionHealthy = false;
			var testContext = new kCura.Data.RowDataGateway.Context(_options.ConnectionString); 
			try
			{
				testContext.GetConnection();
				isConnectionHealthy = true;
				testContext.GetConnection().Close();
			}
			catch
			{
				InternalLogger.Write("Database Connection Failed.", _options);
			}
			IsConnectionHealthy = isConnectionHealthy;
		}

		/// <summary>
		/// Has a side effect: a new date is stored in _lastUpdated, so a second call with the same
		/// date returns false. A NULL date or an empty Tracker table also returns false.
		/// </summary>
		private bool DatabaseUpdated()
		{
			var updated = false;
			var date = new kCura.Data.RowDataGateway.Context(_options.ConnectionString).ExecuteSqlStatementAsScalar<DateTime?>("SELECT TOP 1 [LastUpdated] FROM [eddsdbo].[Tracker]", 30);
			if (date != null && !DateTime.Equals(date.Value,_lastUpdated))
			{
				_lastUpdated = date.Value;
				updated = true;
			}
			return updated;
		}

		public List<Sink> GetAllSinks()
		{ 
			return _sinks;
		}

		private Sink GetSinkFromRow(IDataReader reader)
		{
			SinkType type = (SinkType)reader[ConfigConstants.TYPE_ID_CAPS];
			// Lowercased to match the lowercased names from RuleSink rows, which rules use to
			// refer to sinks.
			var name = reader[ConfigConstants.NAME_CAPS].ToString().ToLower();
			var data = reader[ConfigConstants.DATA_CAPS].ToString();
			return _sinkFactory.GetSinkFromData(type, name, data);
		}

		public List<Rule> GetAllRules()
		{
			return _rules;
		}

		private class RuleData
		{
			public int ID;
			public LoggingLevel Level;
			public int Order;
		}

		private RuleData GetRuleDataFromRow(IDataReader reader)
		{
			RuleData ruleData = new RuleData();
			ruleData.ID = (int)reader[ConfigConstants.ID_CAPS];
			ruleData.Level = (LoggingLevel)reader[ConfigConstants.LOGGING_LEVEL_CAPS];
			ruleData.Order = (int)reader[ConfigConstants.ORDER_CAPS];
			return ruleData;
		}

		private Rule GetFullRuleFromRow(IDataReader reader)
		{
			// NULL text columns become empty strings rather than null.
			return new Rule()
			{
				Id = (int)reader[ConfigConstants.ID_CAPS],
				Order = (int)reader[ConfigConstants.ORDER_CAPS],
				MachineName = (Convert.IsDBNull(reader[ConfigConstants.MACHINE_NAME_CAPS])) ? "" : (string)reader[ConfigConstants.MACHINE_NAME_CAPS],
				System = (Convert.IsDBNull(reader[ConfigConstants.SYSTEM])) ? "" : (string)reader[ConfigConstants.SYSTEM],
				SubSystem = (Convert.IsDBNull(reader[ConfigConstants.SUB_SYSTEM])) ? "" : (string)reader[ConfigConstants.SUB_SYSTEM],
				Application = (Convert.IsDBNull(reader[ConfigConstants.APPLICATION])) ? "" : (string)reader[ConfigConstants.APPLICATION],
				LoggingLevel = ((LoggingLevel)reader[ConfigConstants.LOGGING_LEVEL_CAPS])
			};
		}

		private class RuleSink
		{
			public int ID;
			public string Name;
		}

		private RuleSink GetRuleSinkFromRow(IDataReader reader)
		{
			RuleSink ruleSink = new RuleSink();
			ruleSink.ID = (int)reader[ConfigConstants.ID_CAPS];
			ruleSink.Name = reader[ConfigConstants.NAME_CAPS].ToString().ToLower();
			return ruleSink;
		}

		/// <summary>
		/// Sorts rules by Order ascending and mutates each Rule in place. For example, rule Id 5
		/// with RuleSink rows (5,"A") and (5,"B") gets Sinks ["a","b"].
		/// </summary>
		private List<Rule> CreateRulesWithSinks(List<Rule> rules, List<RuleSink> ruleSinks)
		{
			List<Rule> rulesWithSinks = new List<Rule>();
			foreach (Rule rule in rules.OrderBy(rule => rule.Order))
			{
				rule.Sinks = ruleSinks.Where(x => x.ID == rule.Id).Select(x=>x.Name).ToList();
				rulesWithSinks.Add(rule);
			}
			return rulesWithSinks;
		}

		public List<Configuration> GetAllConfigurations()
		{
			return _configurations;
		}

		/// <summary>
		/// A NULL PollingInterval defaults to 30.
		/// </summary>
		private Configuration GetFullRuleFromConfiguration(IDataReader reader)
		{
			return new Configuration()
			{
				Id = (int)reader[ConfigConstants.ID_CAPS],
				Order = (int)reader[ConfigConstants.ORDER_CAPS],
				MachineName = (Convert.IsDBNull(reader[ConfigConstants.MACHINE_NAME_CAPS])) ? "" : (string)reader[ConfigConstants.MACHINE_NAME_CAPS],
				System = (Convert.IsDBNull(reader[ConfigConstants.SYSTEM])) ? "" : (string)reader[ConfigConstants.SYSTEM],
				SubSystem = (Convert.IsDBNull(reader[ConfigConstants.SUB_SYSTEM])) ? "" : (string)reader[ConfigConstants.SUB_SYSTEM],
				Application = (Convert.IsDBNull(reader[ConfigConstants.APPLICATION])) ? "" : (string)reader[ConfigConstants.APPLICATION],
				LoggingEnabled = (bool)reader[ConfigConstants.LOGGING_ENABLED_CAPS],
				PollingInterval = (Convert.IsDBNull(reader[ConfigConstants.POLLING_INTERVAL_CAPS])) ? 30 : (int)reader[ConfigConstants.POLLING_INTERVAL_CAPS]
			};
		}

		private void RefreshIfNecessary()
		{
			TestConnection();
			if (IsConnectionHealthy && DatabaseUpdated())
			{
				ReadDatabase();
			}
		}
		
		#region Refresh Rules

		/// <summary>
		/// UpdatePollingInterval must come after UpdateConfiguration, since it reads the freshly
		/// loaded _configurations.
		/// </summary>
		private void ReadDatabase()
		{
			UpdateRules(_context);
			UpdateSinks(_context);
			UpdateConfiguration(_context);
			UpdatePollingInterval();
		}

		private void UpdateRules(kCura.Data.RowDataGateway.Context context)
		{
			var rules = context.ExecuteSqlStatementAsList<Rule>("SELECT [ID], [Order], [Machinename], [System], [SubSystem], [Application], [LoggingLevel] FROM [eddsdbo].[Rule]", GetFullRuleFromRow, null, 30);
			var ruleSinks = new List<RuleSink>();
			if (rules.Count > 0)
			{
				// Skipped when there are no rules, because an empty IN () list is invalid SQL.
				ruleSinks = context.ExecuteSqlStatementAsList<RuleSink>(String.Format("SELECT [ID], [Name] FROM [eddsdbo].[RuleSink] WHERE [ID] IN ({0})", string.Join(",", rules.Select(x => x.Id))), GetRuleSinkFromRow, 30);
			}
			_rules = CreateRulesWithSinks(rules, ruleSinks);
		}

		private void UpdateSinks(kCura.Data.RowDataGateway.Context context)
		{
			_sinks = context.ExecuteSqlStatementAsList<Sink>("SELECT [Name], [TypeID], [Data] FROM [eddsdbo].[Sink]", GetSinkFromRow, 30);
		}

		private void UpdateConfiguration(kCura.Data.RowDataGateway.Context context)
		{
			_configurations = context.ExecuteSqlStatementAsList<Configuration>("SELECT [ID], [Order], [Machinename], [System], [SubSystem], [Application], [LoggingEnabled], [PollingInterval] FROM [eddsdbo].[Configuration]", GetFullRuleFromConfiguration, null, 30);
		}

		#region File Refresh Timer

		/// <summary>
		/// The finally block rearms the timer even when a refresh throws, so polling continues
		/// after failures.
		/// </summary>
		private void OnTick()
		{
			try
			{
				RefreshIfNecessary();
			}
			catch (Exception ex)
			{
				InternalLogger.Write(String.Format(ConfigConstants.PERIODIC_UPDATE_FAILED, ex.ToString()), _options);
			}
			finally
			{
				SetTimer();
			}
		}

		#region TimerReferenceOne

		private void SetTimer()
		{
			var timeInterval = new TimeSpan(0, 0, _pollingInterval);
			// Due time is the interval and the period is infinite, so the timer fires once. A new
			// tick is scheduled only when OnTick finishes, and ticks never overlap.
			_timer.Change(timeInterval, Timeout.InfiniteTimeSpan);
		}

		private void UpdatePollingInterval()
		{
			// The cast to int? makes Max return null for an empty list, which falls back to 30.
			// For example, intervals 10 and 60 give 60, and 10 alone gives 30.
			var max = GetAllConfigurations().Max(config => (int?)config.PollingInterval) ?? 30;
			_pollingInterval = max > 30 ? max : 30;
		}
		#endregion TimerReferenceOne

		#endregion File Refresh Timer

		#endregion Refresh Rules

		/// <summary>
		/// Keeps the server and credentials but replaces the catalog with EDDSLogging. A parse
		/// exception is logged and returns false instead of throwing.
		/// </summary>
		private bool EnsureEDDSLogging()
		{
			var isEDDSLogging = true;
			try
			{ 
				var builder = new SqlConnectionStringBuilder(_options.ConnectionString);
				builder.InitialCatalog = "EDDSLogging";
				_options.ConnectionString = builder.ConnectionString;
			}
			catch(Exception e)
			{
				InternalLogger.Write(String.Format("Database Connection String was an incorrect format. This logger will not have a database reader. {0}", e.ToString()), _options);
				isEDDSLogging = false;
			}
			return isEDDSLogging;
		}

		/// <summary>
		/// Runs on a thread-pool thread, so ReadDatabase replaces the lists while other threads may
		/// be reading them.
		/// </summary>
		private void OnTimerCallback(object state)
		{
			OnTick();
		}
	}
}
