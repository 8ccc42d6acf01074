namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Net;
    using System.Security.Cryptography;

    /// <summary>
    ///     Application level configuration values shared across the framework.
    /// </summary>
    internal interface IGlobalSettings
    {
        #region Properties

        /// <summary>
        ///     Application name for log identification
        /// </summary>
        string ApplicationName { get; set; }

        /// <summary>
        /// Default lifetime for cached entries.
        /// </summary>
        TimeSpan CacheExpiration { get; set; }

        /// <summary>
        /// Regex patterns that match cloud file share root locations. Used to validate instance settings.
        /// </summary>
        IList<string> CloudFileShareRegexPatterns { get; }

        /// <summary>
        ///     Gets or sets a value indicating whether or not the logic in use should be for CLI
        ///     or UI.
        /// </summary>
        bool CommandLineModeEnabled { get; set; }

        /// <summary>
        ///     HTTP status codes that should be treated as fatal errors.
        /// </summary>
        IList<HttpStatusCode> FatalHttpStatusCodes { get; }

        /// <summary>
        /// Builds the detailed error message for a fatal HTTP status code.
        /// </summary>
        Func<HttpStatusCode, string> FatalHttpStatusCodeDetailedMessage { get; set; }

        /// <summary>
        ///     Web exception status codes that should be treated as fatal errors.
        /// </summary>
        IList<WebExceptionStatus> FatalWebExceptionStatusCodes { get; }

        /// <summary>
        /// Builds the detailed error message for a fatal web exception status.
        /// </summary>
        Func<WebExceptionStatus, string> FatalWebExceptionStatusCodeDetailedMessage { get; set; }

        /// <summary>
        ///     The maximum number of bytes per batch file before rolling over to a new file.
        /// </summary>
        long MaxBytesPerBatch { get; set; }

        /// <summary>
        ///     The maximum number of files per a batch file before rolling over to a new file.
        /// </summary>
        int MaxFilesPerBatch { get; set; }

        /// <summary>
        ///     The scope of the memory protected data.
        /// </summary>
        MemoryProtectionScope MemoryProtectionScope { get; set; }

        /// <summary>
        ///     Folder to search for non-assembly plugin libraries
        /// </summary>
        string PluginDirectory { get; set; }

        /// <summary>
        ///     File name filter pattern for plugins
        /// </summary>
        string PluginFileNameFilter { get; set; }

        /// <summary>
        ///     File name match pattern for plugins
        /// </summary>
        string PluginFileNameMatch { get; set; }

        /// <summary>
        ///     Optional override for matching the file name with all directories or current
        ///     directory
        /// </summary>
        SearchOption PluginSearchOption { get; set; }

        /// <summary>
        ///     Interval of when to check for CPU/memory usage during enumeration in order to throttle itself.
        /// </summary>
        double PrecalcCheckIntervalSeconds { get; set; }

        /// <summary>
        ///     Skip over the path when it is too long as determined by the operating system's
        ///     internal path length. Used by disk and upload providers.
        /// </summary>
        bool SkipTooLongPaths { get; set; }

        /// <summary>
        ///     Gets or sets a value indicating whether statistics should be logged.
        /// </summary>
        bool StatisticsLogEnabled { get; set; }

        /// <summary>
        ///     The maximum number of seconds to collect transfer statistics.
        /// </summary>
        double StatisticsLogIntervalSeconds { get; set; }

        /// <summary>
        ///     The maximum number of sample transfer statistics to save between the monitor
        ///     intervals
        /// </summary>
        int StatisticsMaxSamples { get; set; }

        /// <summary>
        ///     Folder to store temp files
        /// </summary>
        string TempDirectory { get; set; }

        /// <summary>
        ///     Perform extra path checks before a copy operation.
        /// </summary>
        /// <remarks>
        ///     Use only when necessary for troubleshooting as these checks incur extra labor
        ///     costs
        /// </remarks>
        bool ValidateResolvedPaths { get; set; }

        #endregion Properties
    }
}
