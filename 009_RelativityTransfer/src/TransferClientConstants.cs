namespace Relativity.Transfer
{
	/// <summary>
	/// Defines well known transfer client constants.
	/// </summary>
	public static class TransferClientConstants
	{
		/// <summary>
		/// The unique identifier for the <see cref="WellKnownTransferClient.Aspera"/> client.
		/// </summary>
		public const string AsperaClientId = "812A70A5-7311-46CC-BE53-07BB8C5F9A7D";

		/// <summary>
		/// The name for the <see cref="WellKnownTransferClient.Aspera"/> client.
		/// </summary>
		public const string AsperaClientName = "Aspera";

		/// <summary>
		/// The alternative name for the <see cref="WellKnownTransferClient.Aspera"/> client.
		/// </summary>
		public const string AsperaClientDisplayName = "Aspera";

		/// <summary>
		/// The unique identifier for the <see cref="WellKnownTransferClient.FileShare"/> client.
		/// </summary>
		public const string FileShareClientId = "0315D6C7-FF07-41E2-9C25-16573FC6B9DE";

		/// <summary>
		/// The name for the <see cref="WellKnownTransferClient.FileShare"/> client.
		/// </summary>
		public const string FileShareClientName = "File-Share";

		/// <summary>
		/// The alternative name for the <see cref="WellKnownTransferClient.FileShare"/> client.
		/// </summary>
		public const string FileShareClientDisplayName = "Direct";

		/// <summary>
		/// The unique identifier for the <see cref="WellKnownTransferClient.Http"/> client.
		/// </summary>
		public const string HttpClientId = "18F9E382-288C-4B6D-8AE8-FBA4D88CD841";

		/// <summary>
		/// The name for the <see cref="WellKnownTransferClient.Http"/> client.
		/// </summary>
		public const string HttpClientName = "Http";

		/// <summary>
		/// The alternative name for the <see cref="WellKnownTransferClient.Http"/> client.
		/// </summary>
		public const string HttpClientDisplayName = "Web";
	}
}
