namespace Relativity.Transfer.AzureFiles
{
	/// <summary>
	/// Exposes configuration specific to the transfer client.
	/// </summary>
	public static class AzureFilesClientConfigurationKeys
	{
		/// <summary>
		/// Gets the root key for referencing Relativity Azure Storage account information in transfer client configuration settings.
		/// </summary>
		public const string StorageAccountConnectionString = "azure-storage-account-connection-string";

		/// <summary>
		/// The root key for referencing the Relativity Azure file share name in transfer client configuration settings.
		/// </summary>
		public const string FileShareName = "azure-files-share-name";

		/// <summary>
		/// The root key for referencing the Relativity Data Movement Library (DML) block size in transfer client configuration settings.
		/// </summary>
		public const string DmlBlockSize = "dml-block-size";

		/// <summary>
		/// The root key for referencing the Relativity Data Movement Library (DML) parallel operations in transfer client configuration settings.
		/// </summary>
		public const string DmlParallelOperations = "dml-parallel-operations";
	}
}
