namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    ///     The interface for getting DNS information
    /// </summary>
    public interface IDnsService
    {
        #region Methods

        /// <summary>Gets the aliases.</summary>
        /// <param name="hostName">Name of the host. It can be Short Host Name, FQN, or IP Address</param>
        /// <returns>
        ///     IList of hostnames for the "Name of the host" and also "127.0.0.1" and "" as possible names
        /// </returns>
        IList<string> GetAliases(string hostName);

        /// <summary>
        ///     Validates whether 'serverPath' is the base of 'path'
        /// </summary>
        /// <param name="serverPath">
        ///     The server path is query parameter
        /// </param>
        /// <param name="path">
        ///     The path is a server share path without the query parameter
        /// </param>
        /// <returns>Returns true if a match exists</returns>
        bool IsBaseOf(Uri serverPath, Uri path);

        #endregion Methods
    }
}
