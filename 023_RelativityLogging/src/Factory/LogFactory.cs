namespace Relativity.Logging.Factory
{
    using System.Collections.Concurrent;
    using System.Threading;
    using Configuration;
    using Configuration.Serilog;
    using Sinks.ConfigSink;
    using Tools;
    using Serilog;
    using Serilog.Configuration;
    using Serilog.Events;
    using System;

    /// <summary>
    /// This class is used to instantiate and manage a single static Ilog instance.
    /// </summary>
    public static class LogFactory
    {
        private const string _ISSUE_RETRIEVING_APPDOMAIN_OPTIONS =
            "There was an issue retrieving the {0} from the AppDomain. Exception: {1}";

        private const string _LOGGER_OPTIONS = "LoggerOptions";
        private const string _LOG_CONFIGURATION = "LogConfiguration";

        private static ICreateConfigurationReader _configReaderFactory;
        private static ICreateSerilogConfigurationManager _serilogConfigManagerFactory;

        /// <summary>
        /// ConfigurationReaderFactory class used to create configuration readers for polling.
        /// </summary>
        internal static ICreateConfigurationReader ConfigurationReaderFactory
        {
            // Created on first use; tests can assign a replacement through the setter.
            get
            {
                if (_configReaderFactory == null)
                {
                    _configReaderFactory = new ConfigurationReaderFactory();
                }

                return _configReaderFactory;
            }

            set
            {
                _configReaderFactory = value;
            }
        }

        /// <summary>
        /// SerilogConfigManagerFactory class used to create configuration readers for polling.
        /// </summary>
        internal static ICreateSerilogConfigurationManager SerilogConfigManagerFactory
        {
            get
            {
                if (_serilogConfigManagerFactory == null)
                {
                    _serilogConfigManagerFactory = new SerilogConfigManagerFactory();
                }

                return _serilogConfigManagerFactory;
            }

            set
            {
                _serilogConfigManagerFactory = value;
            }
        }
        
        /// <summary>
        /// Maintains the set of Loggers currently available in the class.
        /// </summary>
        private static readonly ConcurrentDictionary<LoggerOptions, Lazy<ILog>> _loggerDictionary = new ConcurrentDictionary<LoggerOptions, Lazy<ILog>>(new LoggerOptionsComparer());

        /// <summary>
        /// Returns an existing logger based on passed LoggerOptions. This is the recommended method for getting ILog instance.
        /// Logger with more complex configurations can be set up using generic LogConfiguration
        /// </summary>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        /// <returns>An <see cref="ILog"/>.</returns>
        public static ILog GetLogger(LoggerOptions options)
        {
            return GetLogger(options, (IInternalLogger)null);
        }

        /// <summary>
        /// Returns an existing logger based on passed LoggerOptions and LogConfiguration.
        /// </summary>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        /// <param name="configuration">Overall LogConfiguration.</param>
        /// <returns>An <see cref="ILog"/>.</returns>
        public static ILog GetLogger(LoggerOptions options, LogConfiguration configuration)
        {
            return GetLogger(options, configuration, null);
        }

        /// <summary>
        /// Returns an existing logger based on passed LoggerOptions and internal logger. This is the recommended method for getting ILog instance.
        /// Logger with more complex configurations can be set up using generic LogConfiguration
        /// </summary>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        /// <param name="internalLogger">Serilog internal logger (Serilog Selflog) to replace default internal logger.</param>
        /// <returns>An <see cref="ILog"/>.</returns>
        public static ILog GetLogger(LoggerOptions options, IInternalLogger internalLogger)
        {
            ILog retVal;
            try
            {
                // The value factory can run more than once under a race, but only one Lazy is
                // stored and only its Value builds the logger. Reading configuration happens
                // inside it, so a read failure leaves nothing cached.
                Lazy<ILog> lazyLog = _loggerDictionary.GetOrAdd(
                    options,
                    key =>
                    {
                        SetInternalLogger(internalLogger, options);
                        IReadConfiguration reader = ConfigurationReaderFactory.GetReader(options);
                        LogConfiguration configuration = reader.ReadConfiguation();
                        return new Lazy<ILog>(() => GetLoggerInternal(options, configuration, internalLogger));
                    });
                // If building the logger throws, that same Lazy stays cached and rethrows on every
                // later call, so these options keep getting a NullLogger.
                retVal = lazyLog.Value;
            }
            catch (Exception e)
            {
                InternalLogger.Write($"Could not create logger. Creating NullLogger instead.{Environment.NewLine}{Environment.NewLine}Stacktrace:{Environment.NewLine}{e}", options);
                retVal = new NullLogger();
            }

            return retVal;
        }
        
        /// <summary>
        /// Returns an existing logger based on passed LoggerOptions, LogConfiguration, and internal logger.
        /// </summary>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        /// <param name="configuration">Overall LogConfiguration.</param>
        /// <param name="internalLogger">Serilog internal logger (Serilog Selflog) to replace default internal logger.</param>
        /// <returns>An <see cref="ILog"/>.</returns>
        public static ILog GetLogger(LoggerOptions options, LogConfiguration configuration, IInternalLogger internalLogger)
        {
            ILog retVal;
            try
            {
                // The configuration argument only takes effect when no logger exists yet for these
                // options; an existing cached logger is returned as is.
                Lazy<ILog> lazyLog = new Lazy<ILog>(() => GetLoggerInternal(options, configuration, internalLogger), LazyThreadSafetyMode.ExecutionAndPublication);
                retVal = _loggerDictionary.GetOrAdd(options, lazyLog).Value;
            }
            catch
            {
                retVal = new NullLogger();
            }

            return retVal;
        }

        /// <summary>
        /// Returns an existing logger based on passed LoggerOptions, LogConfiguration, and internal logger.
        /// </summary>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        /// <param name="configuration">Overall LogConfiguration.</param>
        /// <param name="internalLogger">Serilog internal logger (Serilog Selflog) to replace default internal logger.</param>
        /// <returns>An <see cref="ILog"/>.</returns>
        private static ILog GetLoggerInternal(LoggerOptions options, LogConfiguration configuration, IInternalLogger internalLogger)
        {
            // The internal logger is set before sink generation so that setup messages have
            // somewhere to go.
            SetInternalLogger(internalLogger, options);
            var loggerManager = SerilogConfigManagerFactory.GetManager(options, configuration);
            var loggerConfig = loggerManager.GenerateLogConfiguration();
            // The ConfigurableSink does the per-rule routing. The level switch filters events
            // before they reach it, and the enrichers add the option fields to every event.
            ILogger logger = new LoggerConfiguration()
                .WriteTo.Sink(new ConfigurableSink(loggerConfig))
                .MinimumLevel.ControlledBy(loggerConfig.LoggingSwitch)
                .Enrich.FromLogContext()
                .Enrich.WithMachineName()
                .Enrich.WithProcessId()
                .Enrich.WithProperty("AppDomain", AppDomain.CurrentDomain.Id)
                .Enrich.WithProperty("Application", options.Application)
                .Enrich.WithProperty("SubSystem", options.SubSystem)
                .Enrich.WithProperty("System", options.System)
                .CreateLogger();

            return new SerilogWrapper(logger, loggerConfig);
        }

        /// <summary>
        /// Returns Null Logger.
        /// </summary>
        /// <returns>An <see cref="ILog"/>.</returns>
        public static ILog GetNullLogger()
        {
            return new NullLogger();
        }

        /// <summary>
        /// Assigns Logger Options to Current Application Domain.
        /// This function analogous to SetValue() method of HttpApplicationState Class.
        /// </summary>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        /// <param name="configuration">Overall LogConfiguration.</param>
        /// <param name="domain">A app domain.</param>
        public static void SetAppDomainData(LoggerOptions options, LogConfiguration configuration, AppDomain domain)
        {
            domain.SetData(_LOGGER_OPTIONS, options);
            domain.SetData(_LOG_CONFIGURATION, configuration);
        }

        /// <summary>
        /// Gets Logger Options from Current Application Domain.
        /// This function analogous to GetValue() method of HttpApplicationState Class.
        /// This function used when service type application writes to EDDSLog db.
        /// This function could throw an exception while performance counter is getting created first time.
        /// </summary>
        /// <returns>Generates <see cref="LoggerOptions"/>.</returns>
        public static LoggerOptions GetOptionsFromAppDomain()
        {
            // Falls back to default options when nothing has been stored in the AppDomain or
            // reading it fails.
            LoggerOptions options = new LoggerOptions();
            try
            {
                object optionsFromDomain = AppDomain.CurrentDomain.GetData(_LOGGER_OPTIONS);
                if (optionsFromDomain != null)
                {
                    options = (LoggerOptions)optionsFromDomain;
                }
            }
            catch (Exception e)
            {
                InternalLogger.Write(string.Format(_ISSUE_RETRIEVING_APPDOMAIN_OPTIONS, _LOGGER_OPTIONS, e.Message));
            }

            return options;
        }

        /// <summary>
        /// Gets LogConfiguration from Current Application Domain.
        /// This function analogous to GetValue() method of HttpApplicationState Class.
        /// This function used when service type application writes to EDDSLog db.
        /// This function could throw an exception while performance counter is getting created first time.
        /// </summary>
        /// <returns>Retrieves <see cref="LogConfiguration"/>.</returns>
        public static LogConfiguration GetLogConfigurationFromAppDomain()
        {
            // Falls back to an empty configuration when nothing has been stored in the AppDomain
            // or reading it fails.
            LogConfiguration configuration = new LogConfiguration();
            try
            {
                object logConfguraiton = AppDomain.CurrentDomain.GetData(_LOG_CONFIGURATION);
                if (logConfguraiton != null)
                {
                    configuration = (LogConfiguration)logConfguraiton;
                }
            }
            catch (Exception e)
            {
                InternalLogger.Write(string.Format(_ISSUE_RETRIEVING_APPDOMAIN_OPTIONS, _LOG_CONFIGURATION, e.Message));
            }

            return configuration;
        }

        /// <summary>
        /// Initialize the internal logger *before* Serilog. Because we process configs before generating the Serilog logger (specifically in Sink validation) we should create these Serilog internal logs in Relativity.Logging's InternalLogger.
        /// If a provider of this library wants to Set the internal logger, we will still use the provider function.
        /// </summary>
        /// <param name="internalLogger">Serilog internal logger (Serilog Selflog) to replace default internal logger.</param>
        /// <param name="options">A class containing the metadata required to construct a log configuration.</param>
        private static void SetInternalLogger(IInternalLogger internalLogger, LoggerOptions options)
        {
            if (internalLogger != null)
            {
                InternalLogger.Initialize(internalLogger);
            }
            else
            {
                IInternalLogger myInternalLogger;

                // If the event-viewer logger cannot be built, a trace logger is used instead, so
                // an internal logger is always set.
                try
                {
                    myInternalLogger = new InternalEventViewLogger(options);
                }
                catch
                {
                    myInternalLogger = new InternalTraceLogger(options);
                }

                InternalLogger.Initialize(myInternalLogger);
            }
        }
    }
}
