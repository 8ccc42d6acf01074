namespace Relativity.Transfer
{
	/// <summary>
	/// Encapsulates transfer status.
	/// </summary>
	public enum TransferStatus
	{
		/// <summary>
		/// Transfer has not yet started.
		/// </summary>
		NotStarted,

		/// <summary>
		/// Transfer has failed.
		/// </summary>
		Failed,

		/// <summary>
		/// Transfer has fataly failed. This may mean all paths have reached a fatal
		/// error or that the transfer could not handle an uncaught exception.
		/// </summary>
		Fatal,

		/// <summary>
		/// Transfer was successful. This implys all paths are either successful
		/// or skipped as per the configuration.
		/// </summary>
		Successful,

		/// <summary>
		/// Transfer was canceled or stopped.
		/// </summary>
		Canceled,

		/// <summary>
		/// Transfer was successful but exscape with warnings. This implys not all
		/// the paths were successful.
		/// </summary>
		CompletedWithWarnings
	}
}
