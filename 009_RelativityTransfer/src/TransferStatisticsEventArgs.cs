namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Represents the event arguments that represent a transfer statistic event.
	/// </summary>
	public class TransferStatisticsEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="TransferStatisticsEventArgs"/> class.
		/// </summary>
		/// <param name="request">The request.</param>
		/// <param name="statistics">The statistics to transfer.</param>
		public TransferStatisticsEventArgs(ITransferRequest request, ITransferStatistics statistics)
		{
			// Both arguments are required, so handlers can read either one without a null check.
			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			if (statistics == null)
			{
				throw new ArgumentNullException(nameof(statistics));
			}

			this.Request = request;
			this.Statistics = statistics;
		}

		/// <summary>
		/// Gets the transfer request.
		/// </summary>
		public ITransferRequest Request { get; }

		/// <summary>
		/// Gets the transfer statistics.
		/// </summary>
		public ITransferStatistics Statistics { get; }
	}
}
