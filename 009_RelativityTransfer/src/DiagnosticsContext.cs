namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Represents a diagnostics context that contains information about the internal mechanics of a transfer instance.
	/// </summary>
	public sealed class DiagnosticsContext
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticsContext"/> class.
		/// </summary>
		public DiagnosticsContext()
			: this(new DiagnosticConfiguration())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DiagnosticsContext" /> class.
		/// </summary>
		/// <param name="configuration">The diagnostics configuration settings.</param>
		/// <exception cref="ArgumentNullException"><paramref name="configuration"/> is <c>null</c>.</exception>
		public DiagnosticsContext(DiagnosticConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			// The reference cannot be replaced later, but the configuration dictionary itself
			// stays mutable.
			this.Configuration = configuration;
		}

		/// <summary>
		/// Occurs when <see cref="PublishStatusMessage"/> is called.
		/// </summary>
		public event EventHandler<DiagnosticMessageEventArgs> DiagnosticMessage = delegate { };

		/// <summary>
		/// Gets the diagnostics configuration settings..
		/// </summary>
		public DiagnosticConfiguration Configuration { get; }

		/// <summary>
		/// Publishes a diagnostics message to the <see cref="DiagnosticMessage"/> to be consumed by listeners.
		/// </summary>
		/// <param name="clientId">The unique identifier of the client that generated the diagnostic message.</param>
		/// <param name="message">The diagnostic message text.</param>
		public void PublishStatusMessage(Guid clientId, string message)
		{
			// The event starts with an empty handler, so publishing never fails for lack of
			// subscribers. Handlers run synchronously on the caller's thread, and their exceptions
			// reach the caller.
			this.DiagnosticMessage?.Invoke(this, new DiagnosticMessageEventArgs(clientId, message));
		}
	}
}
