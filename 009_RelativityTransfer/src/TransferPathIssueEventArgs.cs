namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Raised by the <see cref="TransferContext"/> when an issue is registered for a path or the job.
	/// </summary>
	public class TransferPathIssueEventArgs : EventArgs
	{
		public TransferPathIssueEventArgs(ITransferRequest request, ITransferIssue issue)
		{
			this.Request = request;
			this.Issue = issue;
		}

		public ITransferRequest Request { get; }

		public ITransferIssue Issue { get; }
	}
}
