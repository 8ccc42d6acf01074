/*
 * Service exception tagged with the InternalServerError (500) fault code; its constructors pass
 * message, inner exception or serialization data straight to ServiceException without adding
 * state.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.InternalServerError)]
	public class SearchProviderException : ServiceException
	{
		public SearchProviderException()
			: base()
		{
		}

		public SearchProviderException(string message)
			: base(message)
		{
		}

		public SearchProviderException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		protected SearchProviderException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}
	}
}
