using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Relativity.Transfer.AzureBlob
{
	/// <summary>
	/// A configuration for the Azure Blob client.
	/// </summary>
	[Serializable]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix", Justification = "The name is more appropriate for its usage.")]
	public class AzureBlobClientConfiguration : ClientConfiguration
	{
		/// <summary>
		/// The default Data Movement Library (DML) block size used during Azure transfers.
		/// </summary>
		public const int DefaultDmlBlockSize = 4 * 1024 * 1024;

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureBlobClientConfiguration"/> class.
		/// </summary>
		public AzureBlobClientConfiguration()
		{
			// Every constructor but the deserializing one calls Initialize first, so later copied
			// values override these defaults.
			this.Initialize();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureBlobClientConfiguration"/> class.
		/// </summary>
		/// <param name="properties">The dictionary of custom properties.</param>
		public AzureBlobClientConfiguration(IDictionary<string, object> properties)
		{
			this.Initialize();

			// Supplied properties are copied after the defaults, so any key they hold replaces its
			// default value.
			base.Copy(properties);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AzureBlobClientConfiguration"/> class.
		/// </summary>
		/// <param name="info">The serialization information.</param>
		/// <param name="context">The serialization context.</param>
		protected AzureBlobClientConfiguration(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// Gets or sets the Azure blob container name.
		/// </summary>
		[ConfigurationDoc("azure-blob-container-name", "The Azure Blob container name.")]
		public string BlobContainerName
		{
			get => this.GetStringValue("azure-blob-container-name", string.Empty);
			set => this["azure-blob-container-name"] = value;
		}

		/// <summary>
		/// Gets or sets the Azure Blob container shared access signature (SAS) URI.
		/// </summary>
		[ConfigurationDoc("azure-blob-sas-uri", "The Azure Blob container shared access signature (SAS) URI.")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings", Justification = "Set from a string from the user.")]
		public string BlobContainerSasUri
		{
			get => this.GetStringValue("azure-blob-sas-uri", string.Empty);
			set => this["azure-blob-sas-uri"] = value;
		}
		
		/// <summary>
		/// Gets or sets the Data Movement Library (DML) block size.
		/// </summary>
		[ConfigurationDoc("dml-block-size", "The Data Movement Library (DML) block size to use for Windows Azure Storage transfers to block blob(s). " + 
			"It must be between 4MB and 100MB and be multiple of 4MB.", defaultValue: DefaultDmlBlockSize)]
		public int DmlBlockSize 
		{ 
			// Falls back to 4 MB (4 * 1024 * 1024 = 4194304 bytes) when the key is absent.
			get => this.GetInt32Value("dml-block-size", DefaultDmlBlockSize);
			set => this["dml-block-size"] = value;
		}

		/// <summary>
		/// Gets or sets the Data Movement Library (DML) parallel operations value.
		/// </summary>
		[ConfigurationDoc("dml-parallel-operations", "The Data Movement Library (DML) total number of work items to process concurrently. " +
			"Downloading or uploading a single blob can consist of a large number of work items.", defaultValue: "Environment.ProcessorCount")]
		public int DmlParallelOperations 
		{ 
			// For example, 4 processors give a default of 32 concurrent work items.
			get => this.GetInt32Value("dml-parallel-operations", Environment.ProcessorCount * 8);
			set => this["dml-parallel-operations"] = value;
		}

		/// <summary>
		/// Gets or sets the Azure Storage account connection string.
		/// </summary>
		[ConfigurationDoc("azure-storage-account-connection-string", "The Azure storage account connection string.")]
		public string StorageAccountConnectionString
		{
			get => this.GetStringValue("azure-storage-account-connection-string", string.Empty);
			set => this["azure-storage-account-connection-string"] = value;
		}

		/// <summary>
		/// Writes all provider keys so the dictionary always holds the client id, client kind and
		/// every setting.
		/// </summary>
		private void Initialize()
		{
			this.BlobContainerName = string.Empty;
			// This id matches the one in the transfer client metadata and constructor.
			this.ClientId = new Guid("962EE9FF-6E12-4EBF-A0C3-F2BB5B1547C4");
			this.Client = WellKnownTransferClient.AzureBlob;
			this.DmlBlockSize = DefaultDmlBlockSize;
			this.DmlParallelOperations = Environment.ProcessorCount * 8;
			this.StorageAccountConnectionString = string.Empty;
			this.BlobContainerSasUri = string.Empty;
		}
	}
}
