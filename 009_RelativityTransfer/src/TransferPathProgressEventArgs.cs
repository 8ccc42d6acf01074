namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Raised by the <see cref="TransferContext"/> when a path's transfer progresses or ends.
	/// </summary>
	public class TransferPathProgressEventArgs : EventArgs
	{
		public TransferPathProgressEventArgs(ITransferRequest request, TransferPathResult result)
		{
			this.Request = request;
			this.Result = result;
		}

		public ITransferRequest Request { get; }

		public TransferPathResult Result { get; }
	}
}
