namespace Relativity.Transfer.Aspera
{
	using global::Aspera.Transfer;

	/// <summary>
	/// Holds one event raised by the Aspera transfer engine, as queued by <see cref="AsperaEventListener"/>.
	/// </summary>
	internal class AsperaEvent
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaEvent"/> class.
		/// </summary>
		/// <param name="transferEvent">The event type.</param>
		/// <param name="sessionStats">The session statistics at the time of the event.</param>
		/// <param name="fileStats">The file statistics, or <c>null</c> for a session event.</param>
		public AsperaEvent(TransferEvent transferEvent, SessionStats sessionStats, FileStats fileStats)
		{
			this.TransferEvent = transferEvent;
			this.SessionStats = sessionStats;
			this.FileStats = fileStats;
		}

		/// <summary>
		/// Gets the event type.
		/// </summary>
		public TransferEvent TransferEvent { get; }

		/// <summary>
		/// Gets the session statistics.
		/// </summary>
		public SessionStats SessionStats { get; }

		/// <summary>
		/// Gets the file statistics.
		/// </summary>
		public FileStats FileStats { get; }
	}
}
