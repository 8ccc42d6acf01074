namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Gets or sets the status code of the install task.
    /// </summary>
    public enum InstallStatusCode
    {
        /// <summary>
        /// Unknown.
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Pending.
        /// </summary>
        Pending = 1,

        /// <summary>
        /// InProgress.
        /// </summary>
        InProgress = 2,

        /// <summary>
        /// Failed.
        /// </summary>
        Failed = 3,

        /// <summary>
        /// Completed.
        /// </summary>
        Completed = 4,

        /// <summary>
        /// Canceled.
        /// </summary>
        Canceled = 5,
    }
}
