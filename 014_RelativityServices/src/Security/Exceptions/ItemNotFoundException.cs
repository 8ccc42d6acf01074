using System;
using System.Net;
using System.Runtime.Serialization;
using Relativity.Services.Exceptions;

namespace Relativity.Services.Security.Exceptions
{
	/// <summary>
	/// 	Requested item not found on the server.
	/// </summary>
	[Serializable]
	[FaultCode(HttpStatusCode.NotFound)]
	public class ItemNotFoundException : Exception
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ItemNotFoundException"/> class.
		/// </summary>
		public ItemNotFoundException() : base("Requested item cannot be found") { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ItemNotFoundException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		public ItemNotFoundException(string message) : base(message) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ItemNotFoundException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="inner">Inner exception.</param>
		public ItemNotFoundException(string message, Exception inner) : base(message, inner) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="ItemNotFoundException"/> class.
		/// </summary>
		/// <param name="info"><see cref="SerializationInfo"/></param>
		/// <param name="context">StreamingContext representing the <see cref="StreamingContextStates"/>.</param>
		protected ItemNotFoundException(SerializationInfo info, StreamingContext context): base (info, context) {}
	}
}
