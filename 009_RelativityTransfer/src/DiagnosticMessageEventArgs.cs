namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Provides data for the <see cref="DiagnosticsContext.DiagnosticMessage"/> event.
	/// </summary>
	public class DiagnosticMessageEventArgs : EventArgs
	{
		/// <summary>
		///  Initializes a new instance of the <see cref="DiagnosticMessageEventArgs"/> class.
		/// </summary>
		/// <param name="clientId">The unique identifier of the client that generated the diagnostic message.</param>
		/// <param name="message">The diagnostic message text.</param>
		public DiagnosticMessageEventArgs(Guid clientId, string message)
		{
			// Neither value is validated. The client id lets one listener tell apart messages from
			// several clients that share a context.
			this.ClientId = clientId;
			this.Message = message;
		}

		/// <summary>
		/// Gets the unique identifier of the client that generated the diagnostic message.
		/// </summary>
		public Guid ClientId { get; }

		/// <summary>
		/// Gets the diagnostic message.
		/// </summary>
		public string Message { get; }
	}
}
