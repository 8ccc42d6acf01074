namespace Relativity.Transfer
{
    /// <summary>
    ///     Key names for the collection of client settings.
    /// </summary>
    public static class ClientConfigurationKeys
    {
        #region Constants

        /// <summary>
        ///     The number of times to retry a bad path.
        /// </summary>
        public const string BadPathErrorsRetry = "bad-path-errors-retry";

        /// <summary>
        ///     The directory for bcp temp storage or UNC share.
        /// </summary>
        public const string BcpRootFolder = "bcp-root-folder";

        /// <summary>
        ///     The client implementation name.
        /// </summary>
        public const string Client = "client";

        /// <summary>
        ///     The unique identification of this data transfer client within the set of
        ///     existing and active data transfer clients (or jobs).
        /// </summary>
        /// <remarks>
        ///     The client ID has a life cycle equal to the data transfer job. As soon as a
        ///     new data transfer job is started, a new client ID will be required to
        ///     identify the new job.
        /// </remarks>
        public const string ClientId = "client-id";

        /// <summary>
        ///     Disable file not found errors from being thrown.
        /// </summary>
        public const string FileNotFoundErrorsDisabled = "file-not-found-errors-disabled";

        /// <summary>
        ///     The number of times to retry a file that is not found.
        /// </summary>
        public const string FileNotFoundErrorsRetry = "file-not-found-errors-retry";

        /// <summary>
        ///     The file system buffer size (in bytes).
        /// </summary>
        public const string FileSystemChunkSize = "file-system-chunk-size";

        /// <summary>
        ///     The transfer type to use: Natives or BulkLoad files.
        /// </summary>
        public const string FileTransferHint = "file-transfer-hint";

        /// <summary>
        ///     The HTTP buffer size (in bytes).
        /// </summary>
        public const string HttpChunkSize = "http-chunk-size";

        /// <summary>
        ///     The HTTP request time-out in seconds.
        /// </summary>
        public const string HttpTimeoutSeconds = "http-timeout-seconds";

        /// <summary>
        ///     The maximum number of concurrent transfers.
        /// </summary>
        public const string MaxJobParallelism = "max-job-parallelism";

        /// <summary>
        ///     Job level retry count.
        /// </summary>
        public const string MaxJobRetryAttempts = "max-job-retry-attempts";

        /// <summary>
        ///     Job HTTP retry count for transient failures.
        /// </summary>
        public const string MaxHttpRetryAttempts = "max-http-retry-attempts";

        /// <summary>
        ///     The minimum data rate (mbps).
        /// </summary>
        public const string MinDataRateMbps = "min-data-rate-mbps";

        /// <summary>
        ///     Overwrite the destination file if it exists already.
        /// </summary>
        public const string OverwriteFiles = "overwrite-files";

        /// <summary>
        ///     The number of times to retry a file that cannot be accessed due to failed
        ///     permissions.
        /// </summary>
        public const string PermissionErrorsRetry = "permission-errors-retry";

        /// <summary>
        ///     Preserve source file and directory creation, modification, and access
        ///     dates on the target.
        /// </summary>
        /// <remarks>
        ///     Does not stop the dates from automatically being changed during the
        ///     transfer operation. Always preserve modification and access dates when the
        ///     target path is Microsoft Azure blob storage.
        /// </remarks>
        public const string PreserveDates = "preserve-dates";

        /// <summary>
        ///     Perform extra path checks before a copy operation. Use only when necessary
        ///     for troubleshooting as these checks incur extra labor costs.
        /// </summary>
        public const string SupportCheckPath = "support-check-path";

        /// <summary>
        ///     The target data rate (mbps).
        /// </summary>
        public const string TargetDataRateMbps = "target-data-rate-mbps";

        /// <summary>
        ///     Transfer empty directories.
        /// </summary>
        public const string TransferEmptyDirectories = "transfer-empty-directories";

        /// <summary>
        ///     The directory path to store TIF transfer log files.
        /// </summary>
        public const string TransferLogDirectory = "transfer-log-directory";

        /// <summary>
        ///     Verify each individual source path.
        /// </summary>
        public const string ValidateSourcePaths = "validate-source-paths";

        /// <summary>
        ///     Mac OSX Settings to save memory.
        /// </summary>
        public const string SavingMemoryMode = "saving-memory-mode";

        /// <summary>
        ///     The ascp version.
        /// </summary>
        public const string AscpVersion = "ascp-version";

        /// <summary>
        ///     Use ascp4.
        /// </summary>
        public const string UseAscp4 = "use-ascp4";

        /// <summary>
        ///     Use legacy web api
        /// </summary>
        public const string UseLegacyWebApi = "use-legacy-webapi";

        #endregion Constants
    }
}
