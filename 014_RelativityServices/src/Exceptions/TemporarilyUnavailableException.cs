/*
 * Service exception tagged with the ServiceUnavailable (503) fault code; its four constructors,
 * including the protected serialization one, hand their arguments to ServiceException without
 * adding state.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.ServiceUnavailable)]
	public class TemporarilyUnavailableException : ServiceException
	{
		public TemporarilyUnavailableException()
			: base()
		{
		}

		public TemporarilyUnavailableException(string message)
			: base(message)
		{
		}

		public TemporarilyUnavailableException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		protected TemporarilyUnavailableException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}
	}
}
