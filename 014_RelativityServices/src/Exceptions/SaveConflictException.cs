/*
 * Service exception tagged with the Conflict (409) fault code; its four constructors pass their
 * arguments unchanged to ServiceException.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.Conflict)]
	public class SaveConflictException : ServiceException
	{
		public SaveConflictException()
			: base()
		{
		}

		public SaveConflictException(string message)
			: base(message)
		{
		}

		public SaveConflictException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Serialization constructor the runtime uses when deserializing this [Serializable]
		/// exception.
		/// </summary>
		protected SaveConflictException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}

	}
}
