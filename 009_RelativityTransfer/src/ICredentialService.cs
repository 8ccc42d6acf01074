namespace Relativity.Transfer
{
    using System.Collections.Generic;

    /// <summary>
    ///     Availble Relativity credentials.
    /// </summary>
    public interface ICredentialService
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
        ///     Gets a collection of available credentials.
        /// </summary>
        /// <param name="token">
        ///     Cancellation token to cancel operation.
        /// </param>
        /// <returns>
        ///     A collection of credentials.
        /// </returns>
        System.Threading.Tasks.Task<IEnumerable<Credential>> GetCredentialsAsync(System.Threading.CancellationToken token);

        /// <summary>
        ///     Gets a collection of available credentials using the specified condition.
        /// </summary>
        /// <param name="condition">
        ///     The condition.
        /// </param>
        /// <param name="token">
        ///     Cancellation token to cancel operation.
        /// </param>
        /// <returns>
        ///     A collection of credentials.
        /// </returns>
        System.Threading.Tasks.Task<IEnumerable<Credential>> GetCredentialsAsync(string condition, System.Threading.CancellationToken token);

        /// <summary>
        ///     Get the Aspera credentials for a resource server asynchronously.
        /// </summary>
        /// <param name="resourceServerArtifactId">
        ///     The resource server Artifact Id.
        /// </param>
        /// <returns>
        ///     The Aspera credentials.
        /// </returns>
        /// <param name="token">
        ///     Cancellation token to cancel operation.
        /// </param>
        System.Threading.Tasks.Task<AsperaCredential> GetResourceServerAsperaCredentialAsync(int resourceServerArtifactId, System.Threading.CancellationToken token);

        #endregion Methods
    }
}
