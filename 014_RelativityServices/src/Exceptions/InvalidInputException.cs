/*
 * Exception for rejected request input, tagged with the BadRequest (400) fault code and able to
 * carry per-property validation errors.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.BadRequest)]
	public class InvalidInputException : ValidationException
	{
		public InvalidInputException()
		{
		}

		public InvalidInputException(string message)
			: base(message)
		{
		}

		public InvalidInputException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		protected InvalidInputException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// None of the constructors fill this, so callers set it afterwards; each entry pairs a
		/// property name with its message.
		/// </summary>
		[FaultSafe]
		public ValidationError[] Errors { get; set; }
	}
}
