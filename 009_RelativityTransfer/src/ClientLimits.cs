namespace Relativity.Transfer
{
	/// <summary>
	/// Represents the path limits of a transfer client; the clients set their own values.
	/// </summary>
	public class ClientLimits
	{
		/// <summary>
		/// The longest path the Windows API takes without the long-path prefix.
		/// </summary>
		public const int DefaultMaxSupportedPathLength = 259;

		public ClientLimits()
		{
			this.MaxSupportedPathLength = DefaultMaxSupportedPathLength;
		}

		public int MaxSupportedPathLength { get; set; }

		public int TransferFileNameLength { get; set; }
	}
}
