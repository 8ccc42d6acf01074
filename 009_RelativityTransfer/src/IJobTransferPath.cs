namespace Relativity.Transfer
{
    using System;

    /// <summary>
    ///     Transfer path details for a job.
    /// </summary>
    public interface IJobTransferPath
    {
        #region Properties

        /// <summary>
        ///     Gets the number of bytes successfully transferred.
        /// </summary>
        long BytesTransferred { get; }

        /// <summary>
        ///     Gets the checksum of the file after being transferred.
        /// </summary>
        string Checksum { get; }

        /// <summary>
        ///     Gets the ending date and time.
        /// </summary>
        DateTime? EndTime { get; }

        /// <summary>
        ///     Gets the index that ensures order preservation between the data that is stored in multiple collections.
        /// </summary>
        int Index { get; }

        /// <summary>
        ///     Gets the source and target paths.
        /// </summary>
        TransferPath Path { get; }

        /// <summary>
        ///     Gets or sets the number of retries for this transfer.
        /// </summary>
        int RetryCount { get; set; }

        /// <summary>
        ///     The starting date and time of job scheduling.
        /// </summary>
        DateTime? StartTime { get; }

        /// <summary>
        ///     Gets or sets the status of the path transfer.
        /// </summary>
        TransferPathStatus Status { get; set; }

        #endregion Properties
    }
}
