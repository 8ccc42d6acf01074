/*
 * Service exception tagged with fault code 422, the HTTP status for unprocessable content, written
 * as a cast integer; its constructors forward their arguments to ServiceException.
 */
using System;
using System.Net;
using System.Runtime.Serialization;
using Relativity.Services;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode((HttpStatusCode)422)]
	public class UnprocessableEntityException : ServiceException
	{
		public UnprocessableEntityException()
			: base()
		{
		}

		public UnprocessableEntityException(string message)
			: base(message)
		{
		}

		public UnprocessableEntityException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		protected UnprocessableEntityException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}
	}
}
