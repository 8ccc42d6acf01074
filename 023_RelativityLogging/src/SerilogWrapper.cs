using System;
using System.Threading;
using Serilog;
using Relativity.Logging.Configuration.Serilog;
using Serilog.Context;

namespace Relativity.Logging
{
	/// <summary>
	/// Wrapper for serilog. This is how we conform to our API
	/// </summary>
	internal class SerilogWrapper : ILog
	{
		/// <summary>
		/// Serilog logger
		/// </summary>
		private readonly ILogger _logger;
		/// <summary>
		/// Holds the enabled flag and the Application, SubSystem and System values; every
		/// context-derived wrapper shares this same instance, so they all report the same enabled
		/// state.
		/// </summary>
		private readonly SerilogLogConfiguration _config;

		/// <summary>
		/// Only report the missing ambient data assembly once.
		/// After it is reported, don't attempt to add AmbientData to the channel any more
		/// </summary>
		private static bool _ambientDataMissing = false;
		/// <summary>
		/// Lock for the above property
		/// </summary>
		private static object _warningLock = new object();
		private const string _COULD_NOT_FIND_AMBIENTDATA_ASSEMBLY = "Relativity.AmbientData is dependency of Relativity.Logging but it was missing. Please add this dependency to your project.";

		/// <summary>
		/// Constructor from Serilog Factory
		/// </summary>
		/// <param name="logger">Serilog logger</param>
		public SerilogWrapper(ILogger logger, SerilogLogConfiguration config)
		{
			this._logger = logger;
			this._config = config;
		}

		/// <summary>
		/// Add context for the logger
		/// </summary>
		/// <typeparam name="T">Source or context type</typeparam>
		/// <returns>The logger wrapper object</returns>
		public ILog ForContext<T>()
		{
			// Each context call builds a new wrapper around a new logger and leaves this wrapper
			// unchanged, so callers must use the returned value.
			return new SerilogWrapper(this._logger.ForContext<T>(), this._config);
		}

		/// <summary>
		/// Add context for the logger
		/// </summary>
		/// <param name="source">Source or context type</param>
		/// <returns>The logger wrapper object</returns>
		public ILog ForContext(Type source)
		{
			ILogger logger = this._logger;
			// A null source keeps the current logger, so ForContext(null) returns an equivalent
			// wrapper and does not throw.
			if (source != null)
			{
				logger = this._logger.ForContext(source);
			}

			return new SerilogWrapper(logger, this._config);
		}

		/// <summary>
		/// Add property for this specific logger
		/// </summary>
		/// <param name="propertyName">new property name</param>
		/// <param name="value">new value</param>
		/// <param name="destructureObjects">If true, the value will be serialized as a structured
		///             object if possible; if false, the object will be recorded as a scalar or simple array.</param>
		/// <returns>The logger wrapper object</returns>
		public ILog ForContext(string propertyName, object value, bool destructureObjects)
		{
			return new SerilogWrapper(this._logger.ForContext(propertyName, value, destructureObjects), this._config);
		}

		/// <summary>
		/// Used to log verbose messages
		/// </summary>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogVerbose(string messageTemplate, params object[] propertyValues)
		{
			// Passes a null exception so both overloads end up on the same enabled check and
			// ambient-data path; the other level overloads do the same.
			this.LogVerbose(null, messageTemplate, propertyValues);
		}

		/// <summary>
		/// Used to log exceptions with Verbose
		/// </summary>
		/// <param name="exception">The exception</param>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogVerbose(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			// When logging is disabled the call returns before any ambient data is read, so a
			// disabled channel never triggers the missing-assembly warning.
			if (IsEnabled)
			{
				Action<ILogger> log = (l) => l.Verbose(exception, messageTemplate, propertyValues);
				TryLogWithAmbientData(log);
			}
		}

		/// <summary>
		/// Used to log debug messages
		/// </summary>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogDebug(string messageTemplate, params object[] propertyValues)
		{
			this.LogDebug(null, messageTemplate, propertyValues);
		}

		/// <summary>
		/// Used to log exceptions with Debug
		/// </summary>
		/// <param name="exception">The exception</param>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogDebug(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			if (IsEnabled)
			{
				Action<ILogger> log = (l) => l.Debug(exception, messageTemplate, propertyValues);
				TryLogWithAmbientData(log);
			}
		}

		/// <summary>
		/// Used to log information messages
		/// </summary>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogInformation(string messageTemplate, params object[] propertyValues)
		{
			this.LogInformation(null, messageTemplate, propertyValues);
		}

		/// <summary>
		/// Used to log exceptions with Information
		/// </summary>
		/// <param name="exception">The exception</param>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogInformation(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			if (IsEnabled)
			{
				Action<ILogger> log = (l) => l.Information(exception, messageTemplate, propertyValues);
				TryLogWithAmbientData(log);
			}
		}

		/// <summary>
		/// Used to log warning messages
		/// </summary>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogWarning(string messageTemplate, params object[] propertyValues)
		{
			this.LogWarning(null, messageTemplate, propertyValues);
		}

		/// <summary>
		/// Used to log exceptions with warning
		/// </summary>
		/// <param name="exception">The exception</param>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogWarning(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			if (IsEnabled)
			{
				Action<ILogger> log = (l) => l.Warning(exception, messageTemplate, propertyValues);
				TryLogWithAmbientData(log);
			}
		}

		/// <summary>
		/// Used to log error messages
		/// </summary>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogError(string messageTemplate, params object[] propertyValues)
		{
			this.LogError(null, messageTemplate, propertyValues);
		}

		/// <summary>
		/// Used to log exceptions with error
		/// </summary>
		/// <param name="exception">The exception</param>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogError(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			if (IsEnabled)
			{
				Action<ILogger> log = (l) => l.Error(exception, messageTemplate, propertyValues);
				TryLogWithAmbientData(log);
			}
		}

		/// <summary>
		/// Used to log fatal messages
		/// </summary>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogFatal(string messageTemplate, params object[] propertyValues)
		{
			this.LogFatal(null, messageTemplate, propertyValues);
		}

		/// <summary>
		/// Used to log exceptions with fatal
		/// </summary>
		/// <param name="exception">The exception</param>
		/// <param name="messageTemplate">The message template</param>
		/// <param name="propertyValues">The message template values</param>
		public void LogFatal(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			if (IsEnabled)
			{
				Action<ILogger> log = (l) => l.Fatal(exception, messageTemplate, propertyValues);
				TryLogWithAmbientData(log);
			}
		}

		/// <summary>
		/// Used to add arbitrary context to the logger
		/// </summary>
		/// <param name="propertyName">The context property</param>
		/// <param name="obj">The context value</param>
		/// <returns>IDisposable to be wrapped in a using statement</returns>
		public IDisposable LogContextPushProperty(string propertyName, object obj)
		{
			// Pushes onto Serilog's ambient LogContext instead of this wrapper's logger, so the
			// property is added to events from any logger in the same flow until the returned
			// handle is disposed.
			return LogContext.PushProperty(propertyName, obj);
		}

		/// <summary>
		/// If the channel is enabled
		/// </summary>
		public bool IsEnabled
		{
			get { return _config.LoggingEnabled; }
		}

		/// <summary>
		/// Application of the logger
		/// </summary>
		public string Application
		{
			get { return _config.Application; }
		}
		/// <summary>
		/// The sub system of the logger
		/// </summary>
		public string SubSystem
		{
			get { return _config.SubSystem; }
		}
		/// <summary>
		/// The system of the logger
		/// </summary>
		public string System
		{
			get { return _config.System; }
		}

		/// <summary>
		/// This will actually log the Ambient data to the call context. This is done per log or log group.
		/// If AmbientData is not available, the log will not be enriched with AmbientData and a debug message will be logged once.
		/// </summary>
		/// <param name="logAction"></param>
		private void TryLogWithAmbientData(Action<ILogger> logAction)
		{
			try
			{
				// Every call reads ambient data again, so OperationID and OperationContext show
				// the current call context and not the values seen when the wrapper was built.
				if (!_ambientDataMissing)
				{
					var logger = EnrichLoggerWithAmbientData(logAction);
					logAction(logger);
				}
				else
				{
					logAction(_logger);
				}
				return;
			}
			catch (Exception ex)
			{
				// Any exception lands here, including one thrown by logAction itself. That
				// disables enrichment for good, and the action runs a second time without
				// enrichment.
				if (!_ambientDataMissing)
				{
					// The check is repeated inside the lock so only one thread writes the debug
					// message and sets the flag, even when several fail at the same moment.
					lock (_warningLock)
					{
						if (!_ambientDataMissing)
						{
							// add a one time message so devs know that AmbientData is not in the output params
							_logger.Debug(ex, _COULD_NOT_FIND_AMBIENTDATA_ASSEMBLY);
							_ambientDataMissing = true;
						}
					}
				}
				//If for some reason, AmbientData.CallContext is not available, log without ambient data
				logAction(_logger);
			}
		}

		/// <summary>
		/// Used to add the AmbientData fields of CallContext to the serilog logger
		/// </summary>
		/// <param name="logAction"></param>
		/// <returns>A serilog logger with the call context added</returns>
		private ILogger EnrichLoggerWithAmbientData(Action<ILogger> logAction)
		{
			// Touching AmbientData.Ambient is where a missing assembly shows up as an exception,
			// and TryLogWithAmbientData catches it. The logAction parameter is not used here.
			ILogger retVal = this._logger
				.ForContext("OperationID", AmbientData.Ambient.OperationID)
				.ForContext("OperationContext", AmbientData.Ambient.OperationContext);

			return retVal;
		}
	}
}
