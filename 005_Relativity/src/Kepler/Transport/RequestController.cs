/*
 * Holds request headers, starting as an empty collection, and a cancellation token that defaults
 * to CancellationToken.None.
 */
using System.Collections.Specialized;
using System.Threading;

namespace Relativity.Kepler.Transport
{
	public class RequestController : IRequestController
	{
		public RequestController()
		{
			Headers = new NameValueCollection();
		}

		public NameValueCollection Headers
		{
			get;
			set;
		}

		public CancellationToken CallCancelled
		{
			get;
			set;
		}
	}
}
