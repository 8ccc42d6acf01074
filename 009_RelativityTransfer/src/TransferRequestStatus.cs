namespace Relativity.Transfer
{
	/// <summary>
	/// Encapsulates valid states of the <see cref="ITransferRequest"/> object.
	/// </summary>
	public enum TransferRequestStatus
	{
		/// <summary>
		/// The request has been canceled from the list of paths.
		/// </summary>
		Canceled,

		/// <summary>
		/// The request has started pre-calc.
		/// </summary>
		PreCalcStarted,

		/// <summary>
		/// The request has ended pre-calc.
		/// </summary>
		PreCalcEnded,

		/// <summary>
		/// The request has started transfer
		/// </summary>
		Started,

		/// <summary>
		/// The request has ended transfer
		/// </summary>
		Ended,

		/// <summary>
		/// The request has ended transfer and reached its maximum re-try attempts.
		/// </summary>
		EndedMaxRetry
	}
}
