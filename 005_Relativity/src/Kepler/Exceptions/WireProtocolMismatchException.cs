/*
 * Exception type that its FaultCode attribute tags with HTTP 400 Bad Request. Each constructor
 * passes straight to Exception, including the protected one used when the exception is rebuilt
 * from serialized data.
 */
using System;
using System.Net;
using Relativity.Services.Exceptions;

namespace Relativity.Kepler.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.BadRequest)]
	public class WireProtocolMismatchException : Exception
	{
		public WireProtocolMismatchException()
			: base()
		{
		}
		public WireProtocolMismatchException(String message)
			: base(message)
		{
		}

		public WireProtocolMismatchException(String message, Exception inner) : base(message, inner)
		{
		}
		protected WireProtocolMismatchException(
		  System.Runtime.Serialization.SerializationInfo info,
		  System.Runtime.Serialization.StreamingContext context)
		  : base(info, context)
		{
		}
	}
}
