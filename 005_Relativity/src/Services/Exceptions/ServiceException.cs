/*
 * Serializable exception, tagged with HTTP 500, that carries an extra ErrorDetails object. The
 * message-and-inner constructor copies the inner exception into ErrorDetails. The serialization
 * pair stores ErrorDetails under the key "ErrorDetails" and reads it back.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.InternalServerError)]
	public class ServiceException : Exception, ISerializable
	{
		public ServiceException() : base() { }
		public ServiceException(string message) : base(message) { }

		public ServiceException(string message, Exception innerException) : base(message, innerException)
		{
			this.ErrorDetails = innerException;
		}

		protected ServiceException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			if (info != null)
			{
				this.ErrorDetails = (System.Exception) info.GetValue("ErrorDetails", typeof(System.Exception));
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// extends the base Exception.GetObjectData to add our own properties.
			if (info != null)
			{
				// The dynamic cast lets AddValue choose its overload from the runtime type of
				// ErrorDetails rather than from the object overload.
				info.AddValue("ErrorDetails", (dynamic)this.ErrorDetails);
			}
			base.GetObjectData(info, context);
		}

		public object ErrorDetails { get; set; }
	}
}
