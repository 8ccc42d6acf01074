namespace Relativity.Services.Objects.Exceptions
{
	using System;
	using Relativity.Services.Exceptions;

	/// <summary>
	/// Models exceptions that occur when an event handler fails.
	/// </summary>
	[Serializable]
	[FaultCode(System.Net.HttpStatusCode.InternalServerError)]
	public class EventHandlerFailedException : ServiceException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="EventHandlerFailedException"/> class.
		/// </summary>
		/// <param name="message"> The message describing the exception. </param>
		public EventHandlerFailedException(string message)
			: base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="EventHandlerFailedException"/> class which wraps some
		/// other exception that occurred.
		/// </summary>
		/// <param name="message">
		/// The message describing the exception.
		/// </param>
		/// <param name="innerException">
		/// The exception that occurred that caused this exception to be thrown.
		/// </param>
		public EventHandlerFailedException(string message, Exception innerException)
			: base(message, innerException)
		{
		}
	}
}
