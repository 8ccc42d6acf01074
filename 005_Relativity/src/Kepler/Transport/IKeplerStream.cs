using System;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Threading.Tasks;

namespace Relativity.Kepler.Transport
{
    /// <summary>
    /// A kepler stream interface
    /// </summary>
    public interface IKeplerStream : IDisposable
    {
        /// <summary>
        /// Gets the stream.
        /// </summary>
        /// <returns>A stream of task</returns>
        Task<Stream> GetStreamAsync();

        /// <summary>
        /// Gets or sets the content type.
        /// </summary>
        /// <value>The content type.</value>
        string ContentType { get; set; }

        /// <summary>
        /// Gets or sets the content disposition.
        /// </summary>
        /// <value>The content disposition.</value>
        string ContentDisposition { get; set; }

        /// <summary>
        /// Gets or sets the cache control.
        /// </summary>
        /// <value>The cache control.</value>
        string CacheControl { get; set; }

        /// <summary>
        /// Gets or sets the status code.
        /// </summary>
        /// <value>The status code.</value>
        HttpStatusCode? StatusCode { get; set; }

        /// <summary>
        /// Gets or sets the headers.
        /// </summary>
        /// <value>The headers.</value>
        NameValueCollection Headers { get; set; }
    }
}
