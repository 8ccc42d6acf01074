/*
 * Holds response headers, starting as an empty collection, and an optional status code that stays
 * null until set.
 */
using System.Collections.Specialized;
using System.Net;

namespace Relativity.Kepler.Transport
{
	public class ResponseController : IResponseController
	{
		public ResponseController()
		{
			Headers = new NameValueCollection();
		}

		public NameValueCollection Headers
		{
			get;
			set;
		}

		public HttpStatusCode? StatusCode
		{
			get;
			set;
		}
	}
}
