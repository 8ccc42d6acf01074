namespace Relativity.Transfer
{
	/// <summary>
	/// Lists transfer directions used to describe direction of the transfer.
	/// </summary>
	public enum TransferDirection
	{
		/// <summary>
		/// No direction.
		/// </summary>
		None = 0,

		/// <summary>
		/// Transfer from client to Relativity.
		/// </summary>
		Upload = 1,

		/// <summary>
		/// Transfer from Relativity to client.
		/// </summary>
		Download = 2
	}
}
