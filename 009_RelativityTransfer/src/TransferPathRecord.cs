namespace Relativity.Transfer
{
	/// <summary>
	/// One path read by an <see cref="ITransferPathReader"/>.
	/// </summary>
	public sealed class TransferPathRecord
	{
		public string SourcePath { get; set; }

		public long? SourcePathId { get; set; }

		public object Tag { get; set; }

		public string TargetFileName { get; set; }

		public string TargetPath { get; set; }

		public long TotalBytes { get; set; }
	}
}
