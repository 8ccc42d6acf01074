using System.Collections.Specialized;
using System.Net;
using System.Threading;

namespace Relativity.Kepler.Transport
{
    /// <summary>
    /// A request controller interface
    /// </summary>
    public interface IRequestController
    {
        /// <summary>
        /// Gets or sets headers.
        /// </summary>
        /// <value>The headers.</value>
        NameValueCollection Headers { get; set; }

        /// <summary>
        /// Gets the call cancelled.
        /// 
        /// Typically the call is cancelled when a network timeout or error occurs 
        /// this gives you an opportunity to clean up after an aborted operation.
        /// It is recommended that you monitor this flag when dealing with stream 
        /// copies or long transfers and abort the result if it's cancelled.
        /// 
        /// If you abort before you return from the controller action you should 
        /// ensure that you release the resources associated with the operation.
        /// 
        /// If you return from your controller action without aborting, you risk
        /// consuming resources that have no client.
        /// 
        /// This signal is coupled directly to the address of the sender.
        /// </summary>
        /// <value>The call cancelled.</value>
        CancellationToken CallCancelled { get; set; }
    }

    /// <summary>
    /// A response controller interface
    /// </summary>
    public interface IResponseController
    {
        /// <summary>
        /// Gets or sets headers.
        /// </summary>
        /// <value>The headers.</value>
        NameValueCollection Headers { get; set; }

        /// <summary>
        /// Gets or sets the status code.
        /// </summary>
        /// <value>The status code.</value>
        HttpStatusCode? StatusCode { get; set; }
    }
}
