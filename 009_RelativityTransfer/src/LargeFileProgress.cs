namespace Relativity.Transfer
{
    using System;

    /// <summary>
    /// Progress handler object with support for throttling LargeFileProgress events.
    /// </summary>
    public class LargeFileProgress : IProgress<LargeFileProgressEventArgs>
    {
        /// <summary>
        /// The event handler.
        /// </summary>
        private readonly Action<LargeFileProgressEventArgs> handler;

        /// <summary>
        /// The last timestamp that an event was published successfully for the current transfer path.
        /// </summary>
        private DateTime timestamp;

        /// <summary>
        /// The current transfer path.
        /// </summary>
        private JobTransferPath jobTransferPath;

        /// <summary>
        /// Gets the large file progress rate in seconds.
        /// </summary>
        public double LargeFileProgressRateSeconds { get; }

        /// <summary>
        /// When a path is attached, the last publish time is kept in the path's EndTime, falling
        /// back to StartTime, and then to the local field. Every publish therefore overwrites the
        /// path's EndTime.
        /// </summary>
        private DateTime Timestamp
        {
            // The property has a single backing value per path, so a new LargeFileProgress for the
            // same path carries on the throttling from where the last one left off.
            get => this.jobTransferPath is null ? this.timestamp : this.jobTransferPath.EndTime ?? this.jobTransferPath.StartTime ?? this.timestamp;
            set
            {
                if (this.jobTransferPath is null)
                {
                    this.timestamp = value;
                }
                else
                {
                    this.jobTransferPath.EndTime = value;
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LargeFileProgress"/> class.
        /// </summary>
        /// <param name="handler">The event handler.</param>
        /// <param name="largeFileProgressRateSeconds">The large file progress rate in seconds.</param>
        /// <param name="jobTransferPath">The current transfer path object.</param>
        public LargeFileProgress(Action<LargeFileProgressEventArgs> handler, double largeFileProgressRateSeconds, JobTransferPath jobTransferPath)
            : this(handler, largeFileProgressRateSeconds)
        {
            // This runs after the chained constructor has already set Timestamp, so the initial
            // DateTime.Now goes into the local field. An attached path's EndTime or StartTime is
            // used from then on, and if both are null the local field is used.
            this.jobTransferPath = jobTransferPath;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LargeFileProgress"/> class.
        /// </summary>
        /// <param name="handler">The event handler.</param>
        /// <param name="largeFileProgressRateSeconds">The large file progress rate in seconds.</param>
        public LargeFileProgress(Action<LargeFileProgressEventArgs> handler, double largeFileProgressRateSeconds)
        {
            this.LargeFileProgressRateSeconds = largeFileProgressRateSeconds;
            this.handler = handler;
            // The window starts at construction, so the first report in the middle of a transfer
            // waits for a full interval.
            this.Timestamp = DateTime.Now;
        }

        /// <summary>
        /// Reports a change in transfer progress.
        /// </summary>
        /// <param name="value">The value of the updated progress.</param>
        public void Report(LargeFileProgressEventArgs value)
        {
            if (value == null)
            {
                throw new ArgumentNullException(nameof(value));
            }

            // Publishing and the timestamp update are not locked, so concurrent reports can each
            // publish inside one interval.
            if (this.ShouldPublishLargeFileProgress(value.TotalTransferredBytes, value.TotalBytes, value.ChunkNumber))
            {
                this.handler.Invoke(value);

                // Update the last timestamp for the current transfer path
                this.Timestamp = DateTime.Now;
            }
        }

        /// <summary>
        /// Determines if large file progress event should be published.
        /// </summary>
        /// <param name="totalTransferredBytes">The total number of transferred bytes.</param>
        /// <param name="totalBytes">The total number of bytes.</param>
        /// <param name="chunkNumber">The number indicating the current chunk number being transferred.</param>
        /// <returns>True if the large file progress event should be published; otherwise, false.</returns>
        private bool ShouldPublishLargeFileProgress(long totalTransferredBytes, long totalBytes, int chunkNumber)
        {
            // Chunk 0 and chunk 1 are never published, and totals larger than the file size are
            // ignored as invalid.
            if (totalTransferredBytes > totalBytes || chunkNumber <= 1)
            {
                return false;
            }

            // Completion always publishes, whatever the rate, so the final 100% is never
            // throttled. A rate of 0 or below publishes every eligible report.
            return totalTransferredBytes == totalBytes || (DateTime.Now - this.Timestamp).TotalSeconds >= this.LargeFileProgressRateSeconds;
        }
    }
}
