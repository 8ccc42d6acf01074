namespace Relativity.Logging.Configuration
{
    using System;
    using Relativity.Logging.Tools;

    /// <summary>
    /// This class is used to match a logger and logger options to its logging configuration. It is a straight map of Rule without the logger sinks and config.
    /// </summary>
    [Serializable]
    public class Configuration
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public Configuration()
        {   
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Configuration"/> class.
        /// </summary>
        /// <param name="machineName">The machine name to match.</param>
        /// <param name="system">The system to match.</param>
        /// <param name="subSystem">The subSystem to match.</param>
        /// <param name="application">The application to match.</param>
        /// <param name="loggingEnabled">Whether logging is enabled for this rule.</param>
        public Configuration(string machineName, string system, string subSystem, string application, bool loggingEnabled)
        : this(machineName, system, subSystem, application, loggingEnabled, pollingInterval: 30)
        {
        }

        internal Configuration(string machineName, string system, string subSystem, string application, bool loggingEnabled, int pollingInterval)
        {
            this.MachineName = machineName;
            this.System = system;
            this.SubSystem = subSystem;
            this.Application = application;
            this.LoggingEnabled = loggingEnabled;
            this.PollingInterval = pollingInterval;
        }

        /// <summary>
        /// Gets or sets the ID of the Configuration Record.
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the Order of the Configuration Record.
        /// </summary>
        public int Order { get; set; }

        /// <summary>
        /// Gets or sets the machine name to match.
        /// </summary>
        public string MachineName { get; set; }

        /// <summary>
        /// Gets or sets the system to match.
        /// </summary>
        public string System { get; set; }

        /// <summary>
        /// Gets or sets the sub system to match.
        /// </summary>
        public string SubSystem { get; set; }

        /// <summary>
        /// Gets or sets the application to match.
        /// </summary>
        public string Application { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the rule should log.
        /// </summary>
        public bool LoggingEnabled { get; set; }

        /// <summary>
        /// Gets or sets the polling interval in minutes.
        /// </summary>
        public int PollingInterval { get; set; }

        /// <summary>
        /// Determine whether a set of logger options matches this configuration.
        /// </summary>
        /// <param name="options">The options for the logger.</param>
        /// <returns>A bool.</returns>
        public bool CompareConfigurationToOptions(LoggerOptions options)
        {
            bool retVal = false;
            try
            {
                // Every field must match. The machine is compared against the local machine name,
                // not a value from the options.
                retVal = this.CompareMachineName(Environment.MachineName)
                    && this.CompareSystem(options.System)
                    && this.CompareSubSystem(options.SubSystem)
                    && this.CompareApplication(options.Application);
            }
            catch (Exception e)
            {
                // Any error while matching is logged and counts as no match.
                InternalLogger.Write($"Error Parsing Configuration {e}.", options);
            }

            return retVal;
        }

        private bool CompareMachineName(string machineName)
        {
            return this.Compare(this.MachineName, machineName);
        }

        private bool CompareSystem(string system)
        {
            return this.Compare(this.System, system);
        }

        private bool CompareSubSystem(string subSystem)
        {
            return this.Compare(this.SubSystem, subSystem);
        }

        private bool CompareApplication(string application)
        {
            return this.Compare(this.Application, application);
        }

        /// <summary>
        /// An empty or "*" rule value matches anything; otherwise the comparison ignores case under
        /// the current culture.
        /// </summary>
        private bool Compare(string ruleArg, string logArg)
        {
            return string.IsNullOrEmpty(ruleArg) || ruleArg == "*" 
                                                 || string.Equals(ruleArg, logArg, StringComparison.CurrentCultureIgnoreCase);
        }
    }
}
