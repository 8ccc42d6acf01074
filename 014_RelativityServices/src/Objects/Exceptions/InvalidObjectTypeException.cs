namespace Relativity.Services.Objects.Exceptions
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Net;
	using System.Runtime.Serialization;
	using Relativity.Services.Exceptions;

	/// <summary>
	/// Models exceptions that occur invalid object type .
	/// </summary>
	[Serializable]
	[FaultCode(HttpStatusCode.BadRequest)]
	public class InvalidObjectTypeException : ValidationException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="InvalidObjectTypeException" /> class.
		/// </summary>
		public InvalidObjectTypeException()
			: base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="InvalidObjectTypeException" /> class.
		/// </summary>
		/// <param name="message"> The message describing the exception.</param>
		public InvalidObjectTypeException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="InvalidObjectTypeException" /> class.
		/// </summary>
		/// <param name="message"> The message describing the exception.</param>
		/// <param name="innerException"> The exception that occurred that caused this exception to be thrown.</param>
		[SuppressMessage("Relativity.CodeQuality", "RELA2003:Exceptions should contain all four required constructors", Justification = "The other constructors are not required.")]
		public InvalidObjectTypeException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="InvalidObjectTypeException" /> class.
		/// </summary>
		/// <param name="info"> The <see cref="SerializationInfo">SerializationInfo</see> that holds the serialized object data about the exception being thrown.</param>
		/// <param name="context"> The <see cref="StreamingContext">StreamingContext</see> that contains contextual information about the source or destination.</param>
		[SuppressMessage("Microsoft.Usage", "CA2240:ImplementISerializableCorrectly", Justification = "Inherits from ValidationException")]
		public InvalidObjectTypeException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}
	}
}
