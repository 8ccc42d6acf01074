/*
 * Tests the Azure Blob transfer client that the plug-in search returns for one workspace on a
 * StandInFixture server, run against a live azurite container. Each test instance gets its own
 * temp folder and its own new container, because xUnit builds a new class instance for every test,
 * and Dispose removes both. FindClient passes connection settings as string keys. Run wraps a
 * single job from creation through completion. Write makes files with known bytes so that
 * downloads can be compared byte for byte with their sources. The workspace's file share is
 * \\files\share\Azure, so blob names begin with "Azure/EDDS1017/".
 */
namespace Backend.Tests.RelativityTransferAzureBlob
{
	using System;
	using System.IO;
	using System.Linq;
	using System.Runtime.Serialization.Formatters.Binary;
	using Microsoft.Azure.Storage.Blob;
	using Relativity.Transfer;
	using Relativity.Transfer.AzureBlob;
	using ServerStandIn;
	using Xunit;

	/// <summary>
	/// Job X9: the Azure Blob client found through the plug-in service, for a workspace of the server's stand-in whose
	/// default file share (a UNC path) maps onto the container's blob folders, against azurite.
	/// </summary>
	[Collection(Backend.Tests.RelativityTransferClient.PluginSearchCollection.Name)]
	public class AzureBlobClientTests : IDisposable
	{
		/// <summary>
		/// The EDDS folder name used in the paths comes from this id: the code builds EDDS1017, and
		/// the expected blob names spell it out.
		/// </summary>
		private const int WorkspaceId = 1017;
		private readonly string root = Path.Combine(Path.GetTempPath(), "azure-blob-" + Guid.NewGuid().ToString("N"));
		private readonly CloudBlobContainer container = AzureJob.CreateContainer();
		private readonly StandInServer server;
		private readonly RelativityTransferHost host;

		public AzureBlobClientTests()
		{
			// The server keeps its data under root/data, and its only workspace uses
			// \\files\share\Azure as its default file share.
			this.server = StandInFixture.Start(Path.Combine(this.root, "data"), StandInFixture.OneWorkspace(WorkspaceId, "Azure", @"\\files\share\Azure"));
			this.host = StandInFixture.Host(this.server, WorkspaceId);
		}

		/// <summary>
		/// The host is disposed and the server stopped before root is deleted, because the server's
		/// data folder is inside root.
		/// </summary>
		public void Dispose()
		{
			this.host.Dispose();
			StandInFixture.Stop(this.server);
			this.container.DeleteIfExists();
			Directory.Delete(this.root, true);
		}

		[Fact]
		public void UploadsAFolderListsTheContainerAndDownloadsItBack()
		{
			// The two files are 5 bytes and 3,000,000 bytes, and the larger one sits in a
			// subfolder to check that folder structure is kept.
			string a = this.Write("src/a.txt", 5), b = this.Write("src/sub/b.bin", 3000000);
			ITransferClient client = this.FindClient(this.container.Name);

#pragma warning disable 618
			// Warning 618 is the compiler's obsolete-member warning, raised by this enumerator
			// API. The search walks root/src with all subfolders and, because PreserveFolders is
			// set, keeps "src/sub" under the UNC target.
			var search = new PathEnumeratorContext(client.Configuration, Path.Combine(this.root, "src"), $@"\\files\share\Azure\EDDS{WorkspaceId}", PathEnumeratorOption.AllDirectories) { PreserveFolders = true };
			ITransferResult up = this.Run(client, TransferRequest.ForUploadJob(search.TargetPath), client.CreatePathEnumerator(true).EnumerateAsync(search).Result.Paths.ToArray());
#pragma warning restore 618

			Assert.Equal(TransferStatus.Successful, up.Status);
			// ListBlobs(null, true) lists blobs flat, so nested names come back as full paths.
			// They are sorted ordinally before comparison.
			Assert.Equal(new[] { "Azure/EDDS1017/src/a.txt", "Azure/EDDS1017/src/sub/b.bin" }, this.container.ListBlobs(null, true).Cast<CloudBlockBlob>().Select(x => x.Name).OrderBy(x => x));

			string back = Path.Combine(this.root, "back");
			// Blob paths start with "/". The first file lands directly in back; the second path's
			// own TargetPath sends it to back/sub instead.
			ITransferResult down = this.Run(client, TransferRequest.ForDownloadJob(back), new TransferPath("/Azure/EDDS1017/src/a.txt"), new TransferPath("/Azure/EDDS1017/src/sub/b.bin") { TargetPath = Path.Combine(back, "sub") });

			Assert.Equal(TransferStatus.Successful, down.Status);
			Assert.Equal(File.ReadAllBytes(a), File.ReadAllBytes(Path.Combine(back, "a.txt")));
			Assert.Equal(File.ReadAllBytes(b), File.ReadAllBytes(Path.Combine(back, "sub", "b.bin")));
		}

		[Fact]
		public void DownloadUnderAnotherLocalNameReadsTheSourcesBlob()
		{
			// The blob is put into the container directly, so the download does not depend on an
			// earlier upload.
			this.container.GetBlockBlobReference("docs/a.txt").UploadFromByteArray(new byte[] { 1, 2, 3 }, 0, 3);
			string back = Path.Combine(this.root, "back");

			// TargetFileName changes only the local file name; the source blob docs/a.txt is still
			// the one read.
			ITransferResult down = this.Run(this.FindClient(this.container.Name), TransferRequest.ForDownloadJob(back), new TransferPath("/docs/a.txt") { TargetFileName = "renamed.txt" });

			Assert.Equal(TransferStatus.Successful, down.Status);
			Assert.Equal(new byte[] { 1, 2, 3 }, File.ReadAllBytes(Path.Combine(back, "renamed.txt")));
		}

		[Fact]
		public void AConfigurationThatWentThroughSerializationUploads()
		{
			var stream = new MemoryStream();
			// The settings are set through typed properties here, not string keys. They go through
			// BinaryFormatter and back, and the copy, cast to its base type, is what selects the
			// client.
			new BinaryFormatter().Serialize(stream, new AzureBlobClientConfiguration { MaxHttpRetryAttempts = 1, MaxJobRetryAttempts = 0, StorageAccountConnectionString = AzureJob.Azurite, BlobContainerName = this.container.Name });
			stream.Position = 0;
			ITransferClient client = StandInFixture.FindClient(this.host, (ClientConfiguration)new BinaryFormatter().Deserialize(stream), WellKnownTransferClient.AzureBlob);

			// "docs" is not a UNC path, so it is used as the blob folder as given, and the blob
			// becomes docs/a.txt.
			ITransferResult up = this.Run(client, TransferRequest.ForUploadJob("docs"), new TransferPath(this.Write("a.txt", 5)));

			Assert.Equal(TransferStatus.Successful, up.Status);
			Assert.True(this.container.GetBlockBlobReference("docs/a.txt").Exists());
		}

		[Fact]
		public void UploadToAContainerThatDoesNotExistFailsEachFile()
		{
			// The container name is "t" followed by 32 hex digits. Taking 20 of those digits after
			// "missing-" gives a 28-character name that is valid but never created.
			ITransferClient client = this.FindClient("missing-" + this.container.Name.Substring(1, 20));

			ITransferResult result = this.Run(client, TransferRequest.ForUploadJob("docs"), new TransferPath(this.Write("a.txt", 5)), new TransferPath(this.Write("b.txt", 7)));

			Assert.Equal(TransferStatus.Failed, result.Status);
			Assert.Equal(0, result.TotalTransferredFiles);
			// Each of the two files is counted as failed on its own. No file is transferred, and
			// the job's overall status is Failed.
			Assert.Equal(2, result.TotalFailedFiles);
		}

		private ITransferClient FindClient(string containerName)
		{
			// With no job retries and only one HTTP attempt, a failure is reported without
			// repeated tries.
			var settings = new AzureBlobClientConfiguration { MaxHttpRetryAttempts = 1, MaxJobRetryAttempts = 0 };
			settings["azure-storage-account-connection-string"] = AzureJob.Azurite;
			settings["azure-blob-container-name"] = containerName;
			return StandInFixture.FindClient(this.host, settings, WellKnownTransferClient.AzureBlob);
		}

		/// <summary>
		/// The job is created, given its paths, and completed by blocking on its tasks; using
		/// disposes it even when an assert later fails.
		/// </summary>
		private ITransferResult Run(ITransferClient client, ITransferRequest request, params TransferPath[] paths)
		{
			request.SubmitApmMetrics = false;
			using (ITransferJob job = client.CreateJobAsync(request).Result)
			{
				job.AddPaths(paths);
				return job.CompleteAsync().Result;
			}
		}

		private string Write(string name, int length)
		{
			string path = Path.Combine(this.root, name);
			Directory.CreateDirectory(Path.GetDirectoryName(path));
			// Byte i holds i*7 truncated to a byte, so the pattern repeats every 256 bytes; for
			// example, i = 37 gives 259, which is stored as 3.
			File.WriteAllBytes(path, Enumerable.Range(0, length).Select(i => (byte)(i * 7)).ToArray());
			return path;
		}
	}
}
