namespace Relativity.Transfer
{
	/// <summary>
	/// Lists the well-known transfer clients.
	/// </summary>
	public enum WellKnownTransferClient
	{
		/// <summary>
		/// No client has been assigned.
		/// </summary>
		Unassigned = 0,

		/// <summary>
		/// The file share client.
		/// </summary>
		FileShare = 1,

		/// <summary>
		/// The HTTP client.
		/// </summary>
		Http = 2,

		/// <summary>
		/// The Aspera client.
		/// </summary>
		Aspera = 3,

		/// <summary>
		/// A third-party client.
		/// </summary>
		ThirdParty = 4,

		/// <summary>
		/// The Azure Blob storage client.
		/// </summary>
		AzureBlob = 5,

		/// <summary>
		/// The Azure Files storage client.
		/// </summary>
		AzureFiles = 6
	}
}
