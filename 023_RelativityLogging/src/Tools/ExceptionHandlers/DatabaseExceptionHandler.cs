/*
 * Guards another database reader the same way: each member runs the wrapped call through
 * ExceptionHandlerHelper.Execute, so an exception is written to InternalLogger and turned into a
 * default result rather than passed on.
 */
using System;
using System.Collections.Generic;
using Relativity.Logging.Configuration;
using Relativity.Logging.Configuration.EDDS;

namespace Relativity.Logging.Tools.ExceptionHandlers
{
	//We are using the MarshalByRefObject because this class will be accessible on any appdomain that refers to it
	public class DatabaseExceptionHandler : MarshalByRefObject, IReadDatabase
	{
		private readonly IReadDatabase _databaseReader;

		public DatabaseExceptionHandler(IReadDatabase databaseReader)
		{
			_databaseReader = databaseReader;
		}

		/// <summary>
		/// A failed check reads as false, so an exception while probing the connection is reported
		/// as an unhealthy connection.
		/// </summary>
		public bool IsConnectionHealthy => ExceptionHandlerHelper.Execute(() => _databaseReader.IsConnectionHealthy,
			"An error occured while attempting to retrieve connection status.");
		public List<Sink> GetAllSinks()
		{
			return ExceptionHandlerHelper.Execute(() => _databaseReader.GetAllSinks(),
				"An error occured while attempting to read sinks.");
		}

		public List<Rule> GetAllRules()
		{
			return ExceptionHandlerHelper.Execute(() => _databaseReader.GetAllRules(),
				"An error occured while attempting to read rules.");
		}

		public List<Configuration.Configuration> GetAllConfigurations()
		{
			return ExceptionHandlerHelper.Execute(() => _databaseReader.GetAllConfigurations(),
				"An error occured while attempting to read configurations.");
		}
	}
}
