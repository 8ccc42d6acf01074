/*
 * Wraps another configuration-file reader so that each call goes through
 * ExceptionHandlerHelper.Execute. That helper catches any exception, writes the given message and
 * the exception to InternalLogger, and returns the default value instead of throwing. Callers
 * therefore get null lists, false, 0 or a default setting on a failed read and must treat those as
 * nothing read.
 */
using System;
using System.Collections.Generic;
using Relativity.Logging.Configuration;

namespace Relativity.Logging.Tools.ExceptionHandlers
{
	//We are using the MarshalByRefObject because this class will be accessible on any appdomain that refers to it
	public class ConfigFileExceptionHandler : MarshalByRefObject, IReadFile
	{
		private readonly IReadFile _fileReader;
		private static readonly string _INVALID_POLLING_INTERVAL_ATTRIBUTE = $"The Rules node attribute 'pollingInterval' is corrupted or missing. Using {30}.";

		public ConfigFileExceptionHandler(IReadFile fileReader)
		{
			_fileReader = fileReader;
		}

		public List<Sink> GetAllSinks()
		{
			return ExceptionHandlerHelper.Execute(() => _fileReader.GetAllSinks(),
				"An error occured while attempting to read sinks.");
		}

		public List<Rule> GetAllRules()
		{
			return ExceptionHandlerHelper.Execute(() => _fileReader.GetAllRules(),
				"An error occured while attempting to read rules.");
		}

		public List<Configuration.Configuration> GetAllConfigurations()
		{
			return ExceptionHandlerHelper.Execute(() => _fileReader.GetAllConfigurations(),
				"An error occured while attempting to read configurations.");
		}

		public MasterLoggingConfiguration LoggingSetting => ExceptionHandlerHelper.Execute(() => _fileReader.LoggingSetting,
			"The node kCuraLogging attribute masterLoggingConfiguration is missing or malformed.");


		public void ReadFile()
		{
			ExceptionHandlerHelper.Execute(() => _fileReader.ReadFile(),
				"An error occured while attempting to read a file.");
		}

		/// <summary>
		/// On failure this returns false, which is what the message means by logging being
		/// disabled.
		/// </summary>
		public bool GetEnabled()
		{
			return ExceptionHandlerHelper.Execute(() => _fileReader.GetEnabled(),
				"The Rules node attribute 'enabled' is corrupted or missing. Logging Disabled.");
		}

		/// <summary>
		/// On failure this returns 0, the default of int.
		/// </summary>
		public int GetPollingInterval()
		{
			return ExceptionHandlerHelper.Execute(() => _fileReader.GetPollingInterval(),
				_INVALID_POLLING_INTERVAL_ATTRIBUTE);
		}
	}
}
