using System;
using System.Collections.Generic;

namespace Relativity.Transfer
{
    /// <summary>
    /// Results of connection check
    /// </summary>
    public interface IConnectionCheckResult
    {
        /// <summary>
        /// Client id of the transfer client(if the connection to check was via transfer client)
        /// </summary>
        Guid ClientId { get; }

        /// <summary>
        /// Flag indicating whether check process was successfull or not
        /// </summary>
        bool IsSuccessful { get; }

        /// <summary>
        /// Message from the connection checking
        /// </summary>
        string Message { get; }

        /// <summary>
        /// Detailed information about health check
        /// </summary>
        IDictionary<string, object> HealthCheckDetail { get; }
    }
}
