namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Transfer job retry event arguments.
	/// </summary>
	public class TransferJobRetryEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="TransferJobRetryEventArgs"/> class.
		/// </summary>
		/// <param name="request">Original request parameters object.</param>
		/// <param name="count">Number of paths from the request that will be retried.</param>
		/// <param name="maxAttempts">Number of attempts that the client is allowed to execute the same request.</param>
		public TransferJobRetryEventArgs(ITransferRequest request, int count, int maxAttempts)
		{
			// Only the request is checked; count and maxAttempts are stored as given, with no
			// range check.
			if (request == null)
			{
				throw new ArgumentNullException(nameof(request));
			}

			this.Request = request;
			this.Count = count;
			this.MaxAttempts = maxAttempts;
		}

		/// <summary>
		///  Gets number of paths from the request that will be retried.
		/// </summary>
		public int Count { get; }

		/// <summary>
		/// Gets value representing number of attempts that the client is allowed to execute the same request.
		/// </summary>
		public int MaxAttempts { get; }

		/// <summary>
		/// Gets original request parameters object.
		/// </summary>
		public ITransferRequest Request { get; }
	}
}
