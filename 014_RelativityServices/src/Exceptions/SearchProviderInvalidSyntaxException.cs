/*
 * Service exception tagged with fault code 422, written as a cast integer; its three constructors
 * forward an optional message and inner exception to ServiceException.
 */
using System;
using System.Net;
using Relativity.Services;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode((HttpStatusCode)422)]
	public class SearchProviderInvalidSyntaxException : ServiceException
	{
		public SearchProviderInvalidSyntaxException()
			: base()
		{
		}

		public SearchProviderInvalidSyntaxException(string message)
			: base(message)
		{
		}

		public SearchProviderInvalidSyntaxException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

	}
}
