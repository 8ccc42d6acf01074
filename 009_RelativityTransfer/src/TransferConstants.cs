namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Constants shared by the transfer jobs.
	/// </summary>
	public static class TransferConstants
	{
		/// <summary>
		/// How long a job waits to complete, or to settle before a retry, when the caller gives no time-out.
		/// </summary>
		public static readonly TimeSpan DefaultWaitTimeout = TimeSpan.FromMinutes(5);
	}
}
