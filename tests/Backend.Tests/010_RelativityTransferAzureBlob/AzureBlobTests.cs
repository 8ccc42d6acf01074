/*
 * Tests AzureBlobTransferCommand directly, outside the plug-in search, through AzureJob.Run, with
 * settings given as the raw keys of a plain ClientConfiguration. The tests cover the settings
 * checks that fail the job, access through a container SAS URI alone, a missing blob on download,
 * and the progress events from a large-file upload. Each instance uses its own temp folder and its
 * own new container in azurite.
 */
namespace Backend.Tests.RelativityTransferAzureBlob
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using Microsoft.Azure.Storage.Blob;
	using Relativity.Transfer;
	using Relativity.Transfer.AzureBlob;
	using Relativity.Transfer.AzureBlob.Resources;
	using Xunit;

	/// <summary>The rules of the Azure Blob client's command (the job the client builds) against azurite.</summary>
	public class AzureBlobTests : IDisposable
	{
		private readonly string root = Path.Combine(Path.GetTempPath(), "azure-blob-" + Guid.NewGuid().ToString("N"));
		private readonly CloudBlobContainer container = AzureJob.CreateContainer();

		public AzureBlobTests()
		{
			// Directory.Delete throws when the folder does not exist, so root is created here so
			// that Dispose works even for a test that writes nothing.
			Directory.CreateDirectory(this.root);
		}

		public void Dispose()
		{
			Directory.Delete(this.root, true);
			this.container.DeleteIfExists();
		}

		/// <summary>
		/// The rows are: no account information at all; a connection string without a container; a
		/// malformed connection string; and an ill-formed SAS URI. Each row gives the resource name
		/// of the message it expects.
		/// </summary>
		[Theory]
		[InlineData(null, null, null, nameof(AzureBlobStrings.AzureStorageAccountInfoNotProvidedErrorMessage))]
		[InlineData(AzureJob.Azurite, null, null, nameof(AzureBlobStrings.BlobConnectionInfoNotProvidedErrorMessage))]
		[InlineData("AccountName=x;Nonsense", "docs", null, nameof(AzureBlobStrings.InvalidStorageAccountErrorMessage))]
		[InlineData(null, null, "no uri", nameof(AzureBlobStrings.SasUriIsNotWellFormedErrorMessage))]
		public void SettingsAreCheckedBeforeAnyFile(string connectionString, string containerName, string sasUri, string message)
		{
			var request = TransferRequest.ForUpload(new[] { new TransferPath(this.Write("a.txt", 5)) }, "docs", new TransferContext());

			var e = Assert.Throws<TransferException>(() => this.Run(request, connectionString, containerName, sasUri));

			// The message is looked up by resource name so that the test compares against the
			// exact localized text.
			Assert.Equal(AzureBlobStrings.ResourceManager.GetString(message), e.Message);
			Assert.True(e.Fatal);
		}

		[Fact]
		public void ContainerSasUriAloneReachesTheContainer()
		{
			// GetSharedAccessSignature returns only the query token, so it is appended to the
			// container URI. The token grants read, write and create rights for one hour.
			string sas = this.container.Uri + this.container.GetSharedAccessSignature(new SharedAccessBlobPolicy
			{
				Permissions = SharedAccessBlobPermissions.Read | SharedAccessBlobPermissions.Write | SharedAccessBlobPermissions.Create,
				SharedAccessExpiryTime = DateTimeOffset.UtcNow.AddHours(1)
			});
			// A target of "/" puts the blob at the container root as a.txt.
			var request = TransferRequest.ForUpload(new[] { new TransferPath(this.Write("a.txt", 5)) }, "/", new TransferContext());

			ITransferResult result = this.Run(request, null, null, sas);

			Assert.Equal(TransferStatus.Successful, result.Status);
			Assert.True(this.container.GetBlockBlobReference("a.txt").Exists());
		}

		[Fact]
		public void MissingBlobIsSkippedAsNotFoundAndLeavesNoFile()
		{
			string target = Path.Combine(this.root, "dl");
			// Nothing is ever uploaded at docs/none.txt in this container.
			var request = TransferRequest.ForDownload(new[] { new TransferPath("/docs/none.txt") }, target, new TransferContext());

			ITransferResult result = this.Run(request, AzureJob.Azurite, this.container.Name, null);

			// The missing blob is recorded as an issue with the FileNotFound flag, and no empty
			// local file is left behind.
			Assert.Contains(result.Issues, i => i.Attributes.HasFlag(IssueAttributes.FileNotFound));
			Assert.Equal(0, result.TotalTransferredFiles);
			Assert.False(File.Exists(Path.Combine(target, "none.txt")));
		}

		[Fact]
		public void ProgressCarriesTheLibrarysTransferStatus()
		{
			var context = new TransferContext { LargeFileProgressEnabled = true };
			var bytes = new List<long>();
			// Progress events can arrive on pool threads, so the list is only touched under a
			// lock.
			context.LargeFileProgress += (s, e) => { lock (bytes) { bytes.Add(e.TotalTransferredBytes); } };
			var request = TransferRequest.ForUpload(new[] { new TransferPath(this.Write("big.bin", 300000)) { Bytes = 300000 } }, "/", context);

			this.Run(request, AzureJob.Azurite, this.container.Name, null);

			// The library reports its status through Progress<T>, which runs its handler on the pool after the upload returns.
			for (int i = 0; i < 50 && !bytes.Contains(300000); i++)
			{
				// The loop waits at most 50 times 100 ms, about 5 seconds, and stops early once
				// the final count of 300,000 bytes has been seen.
				Thread.Sleep(100);
			}

			Assert.Contains(300000L, bytes);
		}

		private ITransferResult Run(TransferRequest request, string connectionString, string containerName, string sasUri)
		{
			// The settings as a user gives them to the plug-in service: keys of a plain client configuration.
			var settings = new ClientConfiguration();
			// Settings that are not used are stored as null, as a user would leave them unset.
			settings["azure-storage-account-connection-string"] = connectionString;
			settings["azure-blob-container-name"] = containerName;
			settings["azure-blob-sas-uri"] = sasUri;
			var configuration = new AzureBlobClientConfiguration(settings);
			// The command gets the same configuration object and the job service that AzureJob.Run
			// creates.
			return AzureJob.Run(request, configuration, (log, service) => new AzureBlobTransferCommand(log, request, service, ServiceObjectLocator.GetService<IFileSystemService>(), configuration));
		}

		private string Write(string name, int length)
		{
			string path = Path.Combine(this.root, name);
			Directory.CreateDirectory(Path.GetDirectoryName(path));
			File.WriteAllBytes(path, Enumerable.Range(0, length).Select(i => (byte)(i * 7)).ToArray());
			return path;
		}
	}
}
