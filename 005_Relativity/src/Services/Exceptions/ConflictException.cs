using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	/// <summary>
	/// Fault for a request that clashes with the current state of the resource, sent as HTTP 409.
	/// </summary>
	[Serializable]
	[FaultCode(HttpStatusCode.Conflict)]
	public class ConflictException : ServiceException
	{
		public ConflictException()
		{
		}

		public ConflictException(string message) : base(message)
		{
		}

		public ConflictException(string message, Exception innerException) : base(message, innerException)
		{
		}

		protected ConflictException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
