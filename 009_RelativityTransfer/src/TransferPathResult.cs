namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// The outcome of transferring one path: what a path command returns and what the transfer
	/// context publishes as path progress.
	/// </summary>
	public sealed class TransferPathResult
	{
		public long BytesTransferred { get; set; }

		public string Checksum { get; set; }

		public DateTime? EndTime { get; set; }

		public TransferPath Path { get; set; }

		public DateTime? StartTime { get; set; }

		public TransferPathStatus Status { get; set; }
	}
}
