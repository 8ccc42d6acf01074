/*
 * Supplies logging settings from the local config file alone and reloads them when the file
 * changes. ReadConfiguation reads the file into a new LogConfiguration and then installs a
 * watcher. Reload events refill that same object and call ReloadConfig. Read errors are logged
 * rather than thrown, so callers always get a configuration object back.
 */
using System;
using System.Collections.Generic;

using Relativity.Logging.Tools;
using Relativity.Logging.Tools.Watcher;

namespace Relativity.Logging.Configuration.ConfigReaders
{
	public class LocalFile : IReadConfiguration
	{
		private LogConfiguration _configuration;
		private LoggerOptions _options;
		private IReadFile _reader;
		private IWatcherConfigFile _watcher;

		public LocalFile(LoggerOptions options) : this(options, new ConfigFileReader(options), null)
		{ }

		public LocalFile(LoggerOptions options, IReadFile reader) : this(options, reader, null)
		{ }

		/// <summary>
		/// A watcher passed in here is kept as is. SetWatcher then creates none, so OnReloadEvent
		/// is not hooked up.
		/// </summary>
		public LocalFile(LoggerOptions options, IReadFile reader, IWatcherConfigFile watcher)
		{
			_reader = reader;
			_options = options;
			_watcher = watcher;
		}

		public MasterLoggingConfiguration GetMasterLoggingConfiguration()
		{
			// Reflects the file contents only as of the reader's last ReadFile call.
			return _reader.LoggingSetting;
		}

		private void SetWatcher()
		{
			if (_watcher == null)
			{
				_watcher = new ConfigFileWatcher();
				_watcher.SetWatcher(_options.ConfigurationFileLocation, OnReloadEvent);
			}
		}

		public LogConfiguration ReadConfiguation()
		{
			_configuration = new LogConfiguration();

			try
			{
				PopulateConfiguration();
			}
			catch (Exception e)
			{
				InternalLogger.Write(string.Format("Error Populating Configuration {0}.", e), _options);
			}
			// The watcher is set up even when the first read failed, so a later correction to the
			// file can still trigger a reload.
			SetWatcher();

			return _configuration;
		}

		private void PopulateConfiguration()
		{
			// The file must be reread before the getters below, which use the reader's loaded
			// state.
			_reader.ReadFile();

			_configuration.LoggingEnabled = _reader.GetEnabled();
			_configuration.Rules = GetRules();
			_configuration.Sinks = _reader.GetAllSinks();
		}

		private List<Rule> GetRules()
		{
			var rules = _reader.GetAllRules();
			var applicableRules = new List<Rule>();

			foreach (var rule in rules)
			{
				if (rule.CompareRuleToOptions(_options))
				{
					applicableRules.Add(rule);
				}
			}

			return applicableRules;
		}

		private void OnReloadEvent()
		{
			try
			{
				this.PopulateConfiguration();
				this._configuration.ReloadConfig();
			}
			catch (Exception e)
			{
				InternalLogger.Write("LocalFile reload event threw an exception: " + e.Message + " | " + e.StackTrace, _options);
			}
		}
	}
}
