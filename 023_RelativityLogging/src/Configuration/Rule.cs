namespace Relativity.Logging.Configuration
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Relativity.Logging.Tools;

    /// <summary>
    /// This class is used to match a logger and logger options to a logging configuration.
    /// </summary>
    [Serializable]
    public class Rule
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Rule"/> class.
        /// </summary>
        public Rule()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Rule"/> class.
        /// </summary>
        /// <param name="machineName">The machine name to match.</param>
        /// <param name="system">The system to match.</param>
        /// <param name="subSystem">The subSystem to match.</param>
        /// <param name="application">The application to match.</param>
        /// <param name="sinks">The sinks associated with the rule.</param>
        /// <param name="loggingLevel">The level of logging desired.</param>
        public Rule(string machineName, string system, string subSystem, string application, List<string> sinks, LoggingLevel loggingLevel)
        {
            this.MachineName = machineName;
            this.System = system;
            this.SubSystem = subSystem;
            this.Application = application;
            this.Sinks = sinks;
            this.LoggingLevel = loggingLevel;
        }

        /// <summary>
        /// Gets or sets the ID of the Logging Rule Record.
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the Order of the Logging Rule Record.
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
        /// Gets or sets a list of the sinks to log to.
        /// </summary>
        public List<string> Sinks { get; set; }

        /// <summary>
        /// Gets or sets the <see cref="Tools.LoggingLevel"/> to log at.
        /// </summary>
        public LoggingLevel LoggingLevel { get; set; }


        /// <summary>
        /// Gets a numeric value to represent the logging level.
        /// </summary>
        /// <returns>A string.</returns>
        public string GetLoggingLevelNumericValue()
        {
            return ((int)this.LoggingLevel).ToString();
        }

        /// <summary>
        /// Gets a semicolon delimited list of the sinks associated with the configuration rule.
        /// </summary>
        /// <returns>A string.</returns>
        public string GetSemicolonDelimitedSinks()
        {
            // Reading the sinks of a rule without sinks stores a "Default" entry, so this call
            // changes the rule.
            if (this.Sinks == null)
            {
                this.Sinks = new List<string> { "Default" };
            }

            return string.Join(";", this.Sinks.ToArray());
        }

        /// <summary>
        /// Determine whether a rule matches this set of attributes.
        /// </summary>
        /// <param name="obj">the rule to compare to.</param>
        /// <returns>A bool.</returns>
        public override bool Equals(object obj)
        {
            var that = obj as Rule;

            return that != null
                && string.Equals(this.MachineName, that.MachineName, StringComparison.InvariantCulture)
                && string.Equals(this.System, that.System, StringComparison.InvariantCulture)
                && string.Equals(this.SubSystem, that.SubSystem, StringComparison.InvariantCulture)
                && string.Equals(this.Application, that.Application, StringComparison.InvariantCulture)
                && this.LoggingLevel == that.LoggingLevel
                && (this.Sinks == null ? that.Sinks == null : that.Sinks != null && this.Sinks.SequenceEqual(that.Sinks));
        }

        /// <summary>
        /// Gets a value to uniquely identify an object.
        /// </summary>
        /// <returns>An int.</returns>
        public override int GetHashCode()
        {
            // Overflow is allowed to wrap while hash codes are combined.
            unchecked
            {
                var hashCode = this.MachineName?.GetHashCode() ?? 0;
                hashCode = (hashCode * 397) ^ (this.System?.GetHashCode() ?? 0);
                hashCode = (hashCode * 397) ^ (this.SubSystem?.GetHashCode() ?? 0);
                hashCode = (hashCode * 397) ^ (this.Application?.GetHashCode() ?? 0);
                hashCode = (hashCode * 397) ^ (int)this.LoggingLevel;
                hashCode = (hashCode * 397) ^ (this.Sinks == null ? 0 : this.GetHashCodeOfList(this.Sinks));
                return hashCode;
            }
        }

        /// <summary>
        /// Generates a unique hash by summing a set of values based on their hash codes order.
        /// </summary>
        /// <param name="list">A list of strings representing our sinks.</param>
        /// <typeparam name="T">A type.</typeparam>
        /// <returns>An int.</returns>
        public int GetHashCodeOfList<T>(IEnumerable<T> list)
        {
            // Get the Hash Code of the list
            List<int> hashCodeList = new List<int>();
            // Sorting item hashes makes the result ignore list order: for example, hashes 3 and 5
            // give 3*397+5 = 1196 in either order. Duplicate items still count.
            foreach (T t in list)
            {
                hashCodeList.Add(t.GetHashCode());
            }

            // Sort it based on the Hash Code of each individual items
            hashCodeList.Sort();

            int retVal = 0;
            // This loop is not inside an unchecked block, so on long lists it relies on the
            // project's overflow setting.
            foreach (int i in hashCodeList)
            {
                retVal = retVal * 397;
                retVal = retVal + i;
            }

            return retVal;
        }

        /// <summary>
        /// Determines if this rule object matches a set of logging options.
        /// </summary>
        /// <param name="options">A set of options.</param>
        /// <returns>Whether these options match for this rule.</returns>
        public bool CompareRuleToOptions(LoggerOptions options)
        {
            bool retVal = false;
            try
            {
                retVal = this.CompareMachineName(Environment.MachineName)
                    && this.CompareSystem(options.System)
                    && this.CompareSubSystem(options.SubSystem)
                    && this.CompareApplication(options.Application);
            }
            catch (Exception e)
            {
                InternalLogger.Write($"Error Parsing Rule {e}.", options);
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

        private bool Compare(string ruleArg, string logArg)
        {
            // An empty or "*" rule value acts as a wildcard; other values compare ignoring case
            // under the current culture.
            return string.IsNullOrEmpty(ruleArg) || ruleArg == "*" 
                                                 || string.Equals(ruleArg, logArg, StringComparison.CurrentCultureIgnoreCase);
        }
    }
}
