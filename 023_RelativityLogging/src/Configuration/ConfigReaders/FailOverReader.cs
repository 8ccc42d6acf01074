/*
 * Chooses at run time between file-based and database-based logging settings, falling back to the
 * file when the database connection is unhealthy. Each full population reads the config file
 * first. If the file selects EDDS, settings come from the database and a one-second one-shot timer
 * keeps polling. Otherwise the file alone supplies the settings and the timer stays stopped. The
 * _readFromFile and _readFromDatabase flags record the current source, so a fallback to the file
 * happens once per outage. A file watcher re-runs the whole selection whenever the config file
 * changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Relativity.Logging.Configuration.EDDS;
using Relativity.Logging.Tools;
using Relativity.Logging.Tools.Watcher;

namespace Relativity.Logging.Configuration.ConfigReaders
{
	public class FailOverReader : IReadConfiguration
	{
		private LogConfiguration _configuration;
		private LoggerOptions _options;
		private IReadDatabase _databaseReader;
		private System.Threading.Timer _timer;
		private IReadFile _reader;
		private IWatcherConfigFile _watcher;
		/// <summary>
		/// True while the current settings came from the file. It lets FailOver skip repeated file
		/// reads during one outage.
		/// </summary>
		private bool _readFromFile;
		private bool _readFromDatabase;

		public FailOverReader(LoggerOptions options) : this(options, new ConfigFileReader(options), new DatabaseReader(options))
		{ }

		public FailOverReader(LoggerOptions options, IReadDatabase databaseReader) : this(options, new ConfigFileReader(options), databaseReader)
		{ }

		public FailOverReader(LoggerOptions options, IReadFile fileReader, IReadDatabase databaseReader)
		{
			_reader = fileReader;
			_databaseReader = databaseReader;
			_options = options;
			_watcher = InitializeWatcher();
			_timer = new System.Threading.Timer(OnTimerCallback);
		}

		public LogConfiguration ReadConfiguation()
		{
			_configuration = new LogConfiguration();

			PopulateConfiguration();

			return _configuration;
		}

		private void PopulateConfiguration()
		{
			try
			{
				// Polling is paused first, so a tick cannot run while the source is being
				// re-chosen.
				StopTimer();

				_reader.ReadFile();

				if (_reader.LoggingSetting == MasterLoggingConfiguration.EDDS)
				{
					_readFromDatabase = true;

					PopulateDatabaseWithFailOver(forcePopulateFromDatabase: true);

					// Only the database mode polls. The timer is armed after the first database
					// (or fallback) load.
					SetTimer();
				}
				else
				{
					_readFromDatabase = false; _readFromFile = true;
					PopulateFromFile();
				}
			}
			catch (Exception e)
			{
				InternalLogger.Write(string.Format("Error Populating Configuration {0}.", e), _options);
			}
		}

		private void PopulateFromDatabase()
		{
			_configuration.LoggingEnabled = GetEnabled();
			_configuration.Sinks = _databaseReader.GetAllSinks();
			_configuration.Rules = GetRulesFromDatabase();
		}

		private void PopulateFromFile()
		{
			_configuration.LoggingEnabled = _reader.GetEnabled();
			_configuration.Sinks = _reader.GetAllSinks();
			_configuration.Rules = GetRulesFromFile();
		}

		private IWatcherConfigFile InitializeWatcher()
		{
			if (_watcher == null)
			{
				_watcher = new ConfigFileWatcher();
				_watcher.SetWatcher(_options.ConfigurationFileLocation, OnReloadEvent);
			}

			return _watcher;
		}

		private void PopulateDatabaseWithFailOver(bool forcePopulateFromDatabase)
		{
			if (_databaseReader.IsConnectionHealthy)
			{
				// On a timer tick _readFromDatabase is already true, so a healthy connection
				// reloads from the database on every tick and clears the file flag.
				if (_readFromFile || forcePopulateFromDatabase || _readFromDatabase)
				{
					_readFromFile = false;
					PopulateFromDatabase();
					_configuration.ReloadConfig();
				}
			}
			else
			{
				FailOver();
			}
		}

		private void FailOver()
		{
			if (!_readFromFile)
			{
				PopulateFromFile();
				_readFromFile = true;
				_configuration.ReloadConfig();
			}
		}

		private void OnTick()
		{
			try
			{
				PopulateDatabaseWithFailOver(forcePopulateFromDatabase: false);
			}
			catch (Exception e)
			{
				InternalLogger.Write(string.Format(ConfigConstants.PERIODIC_UPDATE_FAILED, e.ToString()), _options);
			}
			finally
			{
				SetTimer();
			}
		}

		private void SetTimer()
		{
			// Fires once after one second with no period. OnTick re-arms it in its finally block.
			_timer.Change(new TimeSpan(0, 0, 1), System.Threading.Timeout.InfiniteTimeSpan);
		}

		private void StopTimer()
		{
			// Infinite due time and period disable the timer without disposing it.
			_timer.Change(System.Threading.Timeout.InfiniteTimeSpan, System.Threading.Timeout.InfiniteTimeSpan);
		}

		private List<Rule> GetRulesFromFile()
		{
			List<Rule> rules = _reader.GetAllRules();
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

		private List<Rule> GetRulesFromDatabase()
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

			int lowestOrder = applicableConfigs.Min(config => config.Order);

			return applicableConfigs.Where(config => config.Order == lowestOrder).FirstOrDefault();
		}

		private void OnTimerCallback(object state)
		{
			OnTick();
		}

		private void OnReloadEvent()
		{
			try
			{
				// Blocks the watcher callback for a staggered number of seconds before rereading
				// the file.
				System.Threading.Tasks.Task.Delay(new TimeSpan(0, 0, ConfigConstants.GetStaggeredValue())).Wait();
				this.PopulateConfiguration();
				// The null check covers a change event that arrives before ReadConfiguation has
				// created a configuration.
				this._configuration?.ReloadConfig();
			}
			catch (Exception e)
			{
				InternalLogger.Write($"FailOverReader reload event threw an exception: {e.Message} | {e.StackTrace}", _options);
			}
		}
	}
}
