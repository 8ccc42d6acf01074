/*
 * Loads logging settings from the database through an IReadDatabase and keeps them current by
 * polling. ReadConfiguation builds one LogConfiguration, fills it in and starts a one-shot timer.
 * Each timer tick refills that same object and calls ReloadConfig. Only rules and configurations
 * that match the LoggerOptions are kept. The timer is re-armed after every tick, even a failed
 * one, so polling continues and ticks do not overlap.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Relativity.Logging.Configuration.EDDS;
using Relativity.Logging.Tools;

namespace Relativity.Logging.Configuration.ConfigReaders
{
	public class EDDSReader : IReadConfiguration
	{
		private LogConfiguration _configuration;
		private LoggerOptions _options;
		private IReadDatabase _databaseReader;
		private System.Threading.Timer _timer;
		public bool IsConnectionHealthy => _databaseReader.IsConnectionHealthy;

		public EDDSReader(LoggerOptions options) : this(options, new DatabaseReader(options))
		{}

		public EDDSReader(LoggerOptions options, IReadDatabase databaseReader)
		{
			_databaseReader = databaseReader;
			_options = options;
			// The timer is created without a due time, so it does not fire until SetTimer arms it.
			_timer = new System.Threading.Timer(OnTimerCallback);
		}

		/// <summary>
		/// Each call replaces _configuration, so later ticks update only the most recently returned
		/// object.
		/// </summary>
		public LogConfiguration ReadConfiguation()
		{
			_configuration = new LogConfiguration();

			PopulateConfiguration();
			SetTimer();

			return _configuration;
		}

		private void PopulateConfiguration()
		{
			_configuration.LoggingEnabled = GetEnabled();
			_configuration.Sinks = _databaseReader.GetAllSinks();
			_configuration.Rules = GetRules();
		}

		private void OnTick()
		{
			try
			{
				PopulateConfiguration();
				_configuration.ReloadConfig();
			}
			catch (Exception e)
			{
				// Failures are logged and swallowed, so one bad poll leaves the previous settings
				// in place.
				InternalLogger.Write(string.Format(ConfigConstants.PERIODIC_UPDATE_FAILED, e.ToString()), _options);
			}
			finally
			{
				SetTimer();
			}
		}

		private void SetTimer()
		{
			// One-shot: fires once after one second with no period, and OnTick re-arms it
			// afterwards.
			_timer.Change(new TimeSpan(0, 0, 1), System.Threading.Timeout.InfiniteTimeSpan);
		}

		private List<Rule> GetRules()
		{
			List<Rule> rules = _databaseReader.GetAllRules();
			List<Rule> applicableRules = new List<Rule>();

			foreach (Rule rule in rules)
			{
				if (rule.CompareRuleToOptions(_options))
				{
					applicableRules.Add(rule);
				}
			}

			return applicableRules;
		}

		private bool GetEnabled()
		{
			// If no configuration matches the options, logging is reported as disabled.
			Configuration activeConfiguration = GetActiveConfiguration();

			if (activeConfiguration != null)
			{
				return activeConfiguration.LoggingEnabled;
			}
			else
			{
				return false;
			}
		}

		private Configuration GetActiveConfiguration()
		{
			IEnumerable<Configuration> applicableConfigs = _databaseReader.GetAllConfigurations().Where(config => config.CompareConfigurationToOptions(_options));

			if (!applicableConfigs.Any())
			{
				return null;
			}

			// The lowest Order wins. For example, with matching orders 3, 1 and 1, the first entry
			// with Order 1 in database order is used.
			int lowestOrder = applicableConfigs.Min(config => config.Order);

			return applicableConfigs.Where(config => config.Order == lowestOrder).FirstOrDefault();
		}

		private void OnTimerCallback(object state)
		{
			OnTick();
		}
	}
}
