namespace Backend.Tests.RelativityTransferAzureFiles
{
	using System;
	using System.IO;
	using Backend.Tests.RelativityTransferAzureBlob;
	using Relativity.Transfer;
	using Relativity.Transfer.AzureFiles;
	using Relativity.Transfer.AzureFiles.Resources;
	using ServerStandIn;
	using Xunit;

	/// <summary>
	/// Job X10 as far as it runs here (no Azure Files emulator): the client the transfer host makes builds
	/// its job for a workspace of the server's stand-in, maps the UNC target onto the share, and the job's command checks
	/// its settings before any file.
	/// </summary>
	[Collection(Backend.Tests.RelativityTransferClient.PluginSearchCollection.Name)]
	public sealed class AzureFilesClientTests : IDisposable
	{
		private readonly string root = Path.Combine(Path.GetTempPath(), "azure-files-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;
		private readonly RelativityTransferHost host;

		public AzureFilesClientTests()
		{
			this.server = StandInFixture.Start(this.root, StandInFixture.OneWorkspace(1018, "Files", @"\\files\share\Files"));
			this.host = StandInFixture.Host(this.server, 1018);
		}

		public void Dispose()
		{
			this.host.Dispose();
			StandInFixture.Stop(this.server);
			Directory.Delete(this.root, true);
		}

		[Fact]
		public void TheFoundClientsJobChecksItsSettingsBeforeAnyFile()
		{
			var settings = new AzureFilesClientConfiguration { MaxHttpRetryAttempts = 1, MaxJobRetryAttempts = 0 };
			settings[AzureFilesClientConfigurationKeys.StorageAccountConnectionString] = "DefaultEndpointsProtocol=https;AccountName=demo;AccountKey=ZGVtbw==";
			ITransferClient found = StandInFixture.FindClient(this.host, settings, WellKnownTransferClient.AzureFiles);
			var request = TransferRequest.ForUploadJob(@"\\files\share\Files\EDDS1018");
			request.SubmitApmMetrics = false;

			using (ITransferJob job = found.CreateJobAsync(request).Result)
			{
				var path = new TransferPath(Path.Combine(this.root, "instance.json"));
				var e = Assert.Throws<TransferException>(() => job.AddPath(path));
				Assert.Equal(AzureFilesStrings.AzureFileShareNameNotProvidedErrorMessage, e.Message);
				// The job mapped the UNC target under the workspace's file share before handing the path on.
				Assert.Equal("/Files/EDDS1018", path.TargetPath);
			}

			Assert.Equal("Azure Files", found.DisplayName);
		}
	}
}
