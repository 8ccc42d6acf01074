namespace Relativity.Logging.Configuration
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// This class provides the structure for building a <see cref="SerilogLogConfiguration"/>.
    /// </summary>
    [Serializable]
    public class LogConfiguration
    {
        /// <summary>
        /// Whether or not the logger should log.
        /// </summary>
        public bool LoggingEnabled;

        /// <summary>
        /// Our list of potential rules, directing log events to various sinks.
        /// </summary>
        public List<Rule> Rules;

        /// <summary>
        /// Our list of sinks to be used to log events.
        /// </summary>
        public List<Sink> Sinks;

        /// <summary>
        /// Assigned inside the assembly by whatever loads the configuration; while it is unset,
        /// ReloadConfig does nothing.
        /// </summary>
        internal Action DoUpdate;

        /// <summary>
        /// Manually triggers a configuration refresh.
        /// </summary>
        public void ReloadConfig()
        {
            if (this.DoUpdate != null)
            {
                this.DoUpdate();
            }
        }
    }
}
