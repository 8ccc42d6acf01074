namespace Relativity.Logging.Configuration
{
    using System;

    /// <summary>
    /// This class serves as a means to express configuration for a simple PeriodicBatchingSink.
    /// </summary>
    [Serializable]
    public abstract class PeriodicBatchingSinkConfig : Sink
    {
        /// <summary>
        /// default batch size limit for PeriodicBatchingSinks.
        /// </summary>
        public const int DefaultBatchSizeLimit = 1000;
        
        /// <summary>
        /// default wait period for PeriodicBatchingSinks.
        /// </summary>
        public const int DefaultWaitPeriodSeconds = 60;

        /// <summary>
        /// Initializes a new instance of the <see cref="PeriodicBatchingSinkConfig"/> class.
        /// </summary>
        /// <param name="name">name of the sink.</param>
        /// <param name="batchSizeLimit">batch size limit.</param>
        /// <param name="waitPeriodSeconds">wait period in seconds.</param>
        protected PeriodicBatchingSinkConfig(string name, int batchSizeLimit, int waitPeriodSeconds) : base(name)
        {
            this.BatchSizeLimit = batchSizeLimit;
            // A zero or negative value falls back to the default; for example 0 becomes 1000 and
            // -5 seconds becomes 60.
            if (this.BatchSizeLimit <= 0)
            {
                this.BatchSizeLimit = DefaultBatchSizeLimit;
            }

            this.WaitPeriodSeconds = waitPeriodSeconds;
            if (this.WaitPeriodSeconds <= 0)
            {
                this.WaitPeriodSeconds = DefaultWaitPeriodSeconds;
            }
        }

        /// <summary>
        /// Gets the count of records to be sent in a batch.
        /// </summary>
        public int BatchSizeLimit { get; }

        /// <summary>
        /// Gets wait period in seconds.
        /// </summary>
        public int WaitPeriodSeconds { get; }

        /// <inheritdoc />  
        public override bool Equals(object obj)
        {
            bool retVal = true;
            var that = obj as PeriodicBatchingSinkConfig;
            if (that == null)
            {
                retVal = false;
            }
            else
            {
                // The name comparison is case-sensitive, unlike rule matching.
                retVal = string.Equals(this.Name, that.Name, StringComparison.InvariantCulture) 
                    && this.BatchSizeLimit == that.BatchSizeLimit
                    && this.WaitPeriodSeconds == that.WaitPeriodSeconds;
            }

            return retVal;
        }

        /// <inheritdoc />  
        public override int GetHashCode()
        {
            // For example, with a null name, batch 1000 and wait 60: (0*397)^1000 = 1000, then
            // (1000*397)^60 = 397060.
            int hashCode = this.Name?.GetHashCode() ?? 0;
            hashCode = (hashCode * 397) ^ this.BatchSizeLimit.GetHashCode();
            hashCode = (hashCode * 397) ^ this.WaitPeriodSeconds.GetHashCode();
            return hashCode;
        }
    }
}
