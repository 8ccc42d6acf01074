namespace Relativity.Transfer
{
    using System;

    /// <summary>
    /// Represents the current state of the paths in the job.
    /// </summary>
    public class JobTransferPath
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="JobTransferPath" /> class.
        /// </summary>
        public JobTransferPath()
        {
            // Every field is set explicitly so that a new path starts with no times, index 0 and
            // status None until the repository assigns it.
            this.BytesTransferred = 0L;
            this.Checksum = null;
            this.EndTime = null;
            this.Index = 0;
            this.Path = null;
            this.RetryCount = 0;
            this.StartTime = null;
            this.Status = TransferPathStatus.None;
        }

        /// <summary>
        /// Gets or sets the number of bytes currently transferred (only available when LogFileProgress is true for Aspera transfers).
        /// </summary>
        public long BytesTransferred { get; set; }

        /// <summary>
        /// Gets or sets the computed checksum for this path.
        /// </summary>
        public string Checksum { get; set; }

        /// <summary>
        /// Gets or sets the time when the path was finished transferring.
        /// </summary>
        public DateTime? EndTime { get; set; }

        /// <summary>
        /// Gets or sets the index of the path within the transfer log (a zero-based index: 0, 1, 2, etc.).
        /// </summary>
        public int Index { get; set; }

        /// <summary>
        /// Gets or sets the path being transferred.
        /// </summary>
        public TransferPath Path { get; set; }

        /// <summary>
        /// Gets or sets the number of retry attempts for the path. A zero (0) indicates the file was not retried.
        /// </summary>
        public int RetryCount { get; set; }

        /// <summary>
        /// Gets or sets the time when the path started transferring.
        /// This property is assigned the first time the path is upserted after it is queued for transfer.
        /// </summary>
        public DateTime? StartTime { get; set; }

        /// <summary>
        /// Gets or sets the current transfer path status.
        /// </summary>
        public TransferPathStatus Status { get; set; }
    }
}
