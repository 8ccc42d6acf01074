namespace Relativity.Transfer.AzureFiles
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Runtime.Serialization;

	/// <summary>
	/// Configures the Azure Files transfer client.
	/// </summary>
	[Serializable]
	[SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix", Justification = "The name is more appropriate for its usage.")]
	public class AzureFilesClientConfiguration : ClientConfiguration
	{
		/// <summary>
		/// The default Data Movement Library (DML) block size used when reading from and writing to underlying streams (4MB).
		/// </summary>
		public const int DefaultDmlBlockSize = 4 * 1024 * 1024;

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesClientConfiguration"/> class.
		/// </summary>
		public AzureFilesClientConfiguration()
		{
			// Defaults are written into the property bag so that documentation and lookups see
			// explicit values.
			this.Initialize();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesClientConfiguration"/> class.
		/// </summary>
		/// <param name="properties">The property collection of client configuration values.</param>
		public AzureFilesClientConfiguration(IDictionary<string, object> properties)
		{
			// Defaults go in first so that values from the supplied properties override them.
			this.Initialize();
			this.Copy(properties);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureFilesClientConfiguration"/> class when deserializing.
		/// </summary>
		/// <param name="info">The information.</param>
		/// <param name="context">The context.</param>
		protected AzureFilesClientConfiguration(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Gets or sets the Azure file share name.
		/// </summary>
		/// <value>
		/// The Azure file share name.
		/// </value>
		[ConfigurationDoc(AzureFilesClientConfigurationKeys.FileShareName, "The Azure Files share name.")]
		public string FileShareName
		{
			get { return this.GetStringValue(AzureFilesClientConfigurationKeys.FileShareName, string.Empty); }
			set { this[AzureFilesClientConfigurationKeys.FileShareName] = value; }
		}

		/// <summary>
		/// Gets or sets the Data Movement Library (DML) block size to use for Windows Azure Storage transfers to file share(s).
		/// </summary>
		/// <value>
		/// The Data Movement Library (DML) block size to use for Windows Azure Storage transfers to file share(s).
		/// </value>
		[ConfigurationDoc(AzureFilesClientConfigurationKeys.DmlBlockSize, "The Data Movement Library (DML) block size to use for Windows Azure Storage transfers to file share(s). It must be between 4MB and 100MB and be multiple of 4MB.", DefaultDmlBlockSize)]
		public int DmlBlockSize
		{
			get { return this.GetInt32Value(AzureFilesClientConfigurationKeys.DmlBlockSize, DefaultDmlBlockSize); }
			set { this[AzureFilesClientConfigurationKeys.DmlBlockSize] = value; }
		}

		/// <summary>
		/// Gets or sets the Data Movement Library (DML) total number of work items to process concurrently.
		/// </summary>
		/// <value>
		/// The Data Movement Library (DML) total number of work items to process concurrently.
		/// </value>
		[ConfigurationDoc(AzureFilesClientConfigurationKeys.DmlParallelOperations, "The Data Movement Library (DML) total number of work items to process concurrently. Downloading or uploading a single file can consist of a large number of work items.", "Environment.ProcessorCount")]
		public int DmlParallelOperations
		{
			// The fallback is 8 work items per processor. For example, 4 processors give 32.
			get { return this.GetInt32Value(AzureFilesClientConfigurationKeys.DmlParallelOperations, Environment.ProcessorCount * 8); }
			set { this[AzureFilesClientConfigurationKeys.DmlParallelOperations] = value; }
		}

		/// <summary>
		/// Gets or sets the relevant Azure Files Relativity Managed Storage account connection information details.
		/// </summary>
		/// <value>
		/// The relevant Azure Storage Account connection information details.
		/// </value>
		[ConfigurationDoc(AzureFilesClientConfigurationKeys.StorageAccountConnectionString, "The Azure storage account connection string.")]
		public string StorageAccountConnectionString
		{
			get { return this.GetStringValue(AzureFilesClientConfigurationKeys.StorageAccountConnectionString, string.Empty); }
			set { this[AzureFilesClientConfigurationKeys.StorageAccountConnectionString] = value; }
		}

		private void Initialize()
		{
			// This Id must stay equal to the Id in the client metadata and the one passed to the
			// base client.
			this.ClientId = new Guid("302B33BB-1CC5-4901-B1CD-78D755986E7A");
			this.Client = WellKnownTransferClient.AzureFiles;

			// Sets the values explicitly rather than relying on the getter fallbacks, so they are
			// present in the property bag.
			this.DmlBlockSize = DefaultDmlBlockSize;
			this.DmlParallelOperations = Environment.ProcessorCount * 8;

			this.FileShareName = string.Empty;
			this.StorageAccountConnectionString = string.Empty;
		}
	}
}
