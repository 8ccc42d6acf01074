namespace Relativity.Transfer
{
    using System.Net;

    using Relativity.Services.ServiceProxy;

    /// <summary>
    ///     Provides access to the security token for communicating with Relativity.
    /// </summary>
    public interface IHttpCredential
    {
        #region Methods

        /// <summary>
        ///     Returns an HTTP Authorization header.
        /// </summary>
        /// <returns>
        ///     The HTTP header.
        /// </returns>
        string GetAuthenticationHeader();

        /// <summary>
        ///     Creates a generic credentials container.
        /// </summary>
        /// <returns>
        ///     The security token.
        /// </returns>
        ICredentials CreateCredentials();

        /// <summary>
        ///     Creates a credentials container.
        /// </summary>
        /// <returns>
        ///     The security token.
        /// </returns>
        Credentials CreateRelativityCredentials();

        /// <summary>
        ///     Deep copy the Http credential to a new object. Be sure to maintain the correct type of http credential.
        /// </summary>
        /// <returns>Returns a deep copy of the current Http credential.</returns>
        IHttpCredential DeepCopy();

        /// <summary>
        ///     Forcefully attempt to obtain a new authentication token used to communicate with Relativity.
        /// </summary>
        void RefreshCredentials();

        #endregion Methods
    }
}
