namespace Relativity.Transfer
{
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    ///     The file storage search interface.
    /// </summary>
    public interface IFileStorageSearch
    {
        #region Properties

        /// <summary>
        ///     Gets the connection information.
        /// </summary>
        RelativityConnectionInfo ConnectionInfo { get; }

        /// <summary>
        ///     Gets or sets the maximum number of retry attempts.
        /// </summary>
        int MaxRetryAttempts { get; set; }

        /// <summary>
        ///     Gets or sets the maximum number of seconds before the web request times out.
        /// </summary>
        double TimeoutSeconds { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        ///     Searches for file storage (BCP) locations asynchronously.
        /// </summary>
        /// <returns>
        ///     The BCP locations.
        /// </returns>
        Task<FileStorageSearchResults> SearchAsync();

        /// <summary>
        ///     Searches for file storage (BCP) locations asynchronously.
        /// </summary>
        /// <param name="token">
        ///     Cancellation token which can be required to cancel long running search.
        /// </param>
        /// <returns>
        ///     The BCP locations.
        /// </returns>
        Task<FileStorageSearchResults> SearchAsync(CancellationToken token);

        /// <summary>
        ///     Searches for file storage (BCP) locations asynchronously.
        /// </summary>
        /// <param name="context">
        ///     The search context.
        /// </param>
        /// <returns>
        ///     The BCP locations.
        /// </returns>
        Task<FileStorageSearchResults> SearchAsync(FileStorageSearchContext context);

        /// <summary>
        ///     Searches for file storage (BCP) locations asynchronously.
        /// </summary>
        /// <param name="context">
        ///     The search context.
        /// </param>
        /// <param name="token">
        ///     Cancellation token which can be required to cancel long running search.
        /// </param>
        /// <returns>
        ///     The BCP locations.
        /// </returns>
        Task<FileStorageSearchResults> SearchAsync(FileStorageSearchContext context, CancellationToken token);

        #endregion Methods
    }
}
