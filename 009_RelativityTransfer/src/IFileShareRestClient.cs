namespace Relativity.Transfer
{
    using System.Threading;
    using System.Threading.Tasks;

    using Relativity.Transfer.Dto;

    /// <summary>
    ///     Rest client for interacting with the FileShare.
    /// </summary>
    internal interface IFileShareRestClient
    {
        #region Methods

        /// <summary>
        ///     Requests a post async.
        /// </summary>
        /// <typeparam name="TResult">
        ///     The type of the result.
        /// </typeparam>
        /// <typeparam name="TRequest">
        ///     The type of the request.
        /// </typeparam>
        /// <param name="message">
        ///     The message.
        /// </param>
        /// <param name="endpoint">
        ///     The endpoint.
        /// </param>
        /// <param name="token">
        ///     The cancellation.
        /// </param>
        /// <returns>
        ///     The result of the POST request.
        /// </returns>
        Task<TResult> RequestPostAsync<TResult, TRequest>(FileShareMessage<TRequest> message, string endpoint, CancellationToken token) where TResult : class, new();

        #endregion Methods
    }
}
