/*
 * Service exception tagged with fault code 421, written as a cast integer, and a fixed
 * ExceptionIdentifier GUID; its constructors only forward message, inner exception or
 * serialization data to ServiceException.
 */
using System;
using System.Net;
using System.Runtime.Serialization;
using Relativity.Services;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[ExceptionIdentifier("E046E195-9204-4964-A656-C187397C346B")]
	[FaultCode((HttpStatusCode)421)]
	public class MisdirectedRequestException : ServiceException
	{
		public MisdirectedRequestException()
			: base()
		{
		}

		public MisdirectedRequestException(string message)
			: base(message)
		{
		}

		public MisdirectedRequestException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Lets the runtime rebuild this [Serializable] exception from serialized data.
		/// </summary>
		protected MisdirectedRequestException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}
	}
}
