/*
 * Runs the file share client that a RelativityTransferHost finds for a workspace of a
 * StandInServer, whose default file location is a temp folder. The constructor starts the server
 * with one workspace and builds a host for it, and Dispose tears them down. FindClient caps HTTP
 * retries and looks up the FileShare client. Run creates a job from a request, adds each path and
 * blocks until the job completes, collecting issues. The tests cover an upload and download round
 * trip that includes an absent file, an explicit UNC setting with connectivity and diagnostics
 * checks, and a configuration passed through BinaryFormatter.
 */
namespace Backend.Tests.RelativityTransferFileShare
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Runtime.Serialization.Formatters.Binary;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.FileShare;
	using ServerStandIn;
	using Xunit;

	/// <summary>
	/// Jobs X4 and X5: the file share client the transfer host makes, for a workspace of the server's
	/// stand-in whose default file location is a folder of this machine.
	/// </summary>
	[Collection(Backend.Tests.RelativityTransferClient.PluginSearchCollection.Name)]
	public class FileShareClientTests : IDisposable
	{
		/// <summary>
		/// The workspace's share is the files folder plus "EDDS" and this id, that is
		/// files/EDDS1000001.
		/// </summary>
		private const int WorkspaceId = 1000001;
		private readonly string root = Path.Combine(Path.GetTempPath(), "fileshare-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;
		private readonly RelativityTransferHost host;

		public FileShareClientTests()
		{
			Directory.CreateDirectory(Path.Combine(this.root, "local", "folder"));
			Directory.CreateDirectory(Path.Combine(this.root, "back"));
			// The server keeps its data under data, and the workspace's file location is files,
			// both under the test root.
			this.server = StandInFixture.Start(Path.Combine(this.root, "data"), StandInFixture.OneWorkspace(WorkspaceId, "Demo", Path.Combine(this.root, "files")));
			this.host = StandInFixture.Host(this.server, WorkspaceId);
		}

		/// <summary>
		/// Teardown goes host first, then server, then the temp folders that both used.
		/// </summary>
		public void Dispose()
		{
			this.host.Dispose();
			StandInFixture.Stop(this.server);
			Directory.Delete(this.root, true);
		}

		[Fact]
		public void UploadsToTheWorkspaceFileShareAndDownloadsBack()
		{
			string local = Path.Combine(this.root, "local");
			File.WriteAllText(Path.Combine(local, "a.txt"), "alpha");
			// The (byte) cast wraps i*7 modulo 256, so the 3,000,000 bytes vary and the later
			// byte-for-byte comparison checks real content.
			File.WriteAllBytes(Path.Combine(local, "big.bin"), Enumerable.Range(0, 3000000).Select(i => (byte)(i * 7)).ToArray());
			File.WriteAllText(Path.Combine(local, "folder", "f1.txt"), "in folder");
			// With FileNotFoundErrorsRetry off and no job retries, missing.txt fails at once
			// instead of being retried.
			ITransferClient client = this.FindClient(new FileShareClientConfiguration { FileNotFoundErrorsRetry = false, MaxJobRetryAttempts = 0 });
			string fileShare = Path.Combine(this.root, "files", "EDDS" + WorkspaceId);

			// missing.txt does not exist locally, so the job rejects it in Run's catch and it
			// never joins the upload. That is why the upload can still end Successful.
			ITransferResult up = this.Run(client, TransferRequest.ForUploadJob(fileShare), null, Path.Combine(local, "a.txt"), Path.Combine(local, "big.bin"), Path.Combine(local, "folder"), Path.Combine(local, "missing.txt"));
			// The client's configuration was left without a UNC path, and it now holds the
			// workspace share.
			Assert.Equal(fileShare, ((FileShareClientConfiguration)client.Configuration).FileShareUncPath);
			Assert.Equal(TransferStatus.Successful, up.Status);
			Assert.Equal("in folder", File.ReadAllText(Path.Combine(fileShare, "folder", "f1.txt")));

			var issues = new List<ITransferIssue>();
			string back = Path.Combine(this.root, "back");
			// Download sources are names relative to the share. missing.txt is accepted as a path
			// here, then fails during the transfer.
			ITransferResult down = this.Run(client, TransferRequest.ForDownloadJob(back), issues, "a.txt", "big.bin", "folder", "missing.txt");
			Assert.Equal(File.ReadAllBytes(Path.Combine(local, "big.bin")), File.ReadAllBytes(Path.Combine(back, "big.bin")));
			Assert.Equal("alpha", File.ReadAllText(Path.Combine(back, "a.txt")));
			Assert.Equal("in folder", File.ReadAllText(Path.Combine(back, "folder", "f1.txt")));
			Assert.Equal(TransferStatus.Failed, down.Status);
			Assert.Equal(1, down.TotalFilesNotFound);
			// The expected total is 3,000,000 bytes of big.bin, plus 5 for "alpha" and 9 for "in
			// folder", which makes 3,000,014. The absent file adds nothing.
			Assert.Equal(3000000 + 5 + 9, down.TotalTransferredBytes);
			ITransferIssue issue = Assert.Single(issues);
			Assert.EndsWith("missing.txt", issue.Path.SourcePath);
			// HasFlag with a combined value is true only when both FileNotFound and Error are set.
			Assert.True(issue.Attributes.HasFlag(IssueAttributes.FileNotFound | IssueAttributes.Error));
		}

		[Fact]
		public void AutoConfigKeepsTheUncSettingAndChecksTheConnectionAndDiagnostics()
		{
			string unc = Path.Combine(this.root, "unc", "EDDS7");
			Directory.CreateDirectory(unc);
			// A FileShareUncPath given up front is kept rather than replaced by the workspace
			// share.
			ITransferClient client = this.FindClient(new FileShareClientConfiguration { FileShareUncPath = unc });

			Assert.True(client.SupportCheckAsync().Result.IsSupported);
			Assert.Equal(unc, ((FileShareClientConfiguration)client.Configuration).FileShareUncPath);
			var messages = new List<string>();
			var context = new DiagnosticsContext();
			context.DiagnosticMessage += (s, e) => messages.Add(e.Message);
			IConnectionCheckResult check = client.ConnectionCheckAsync(context).Result;
			Assert.True(check.IsSuccessful, check.Message);
			Assert.Contains(messages, m => m.Contains("Created the temporary file"));
			// After the connection check, the unc folder holds only EDDS7, so the check left
			// nothing beside it.
			Assert.Equal(new[] { "EDDS7" }, Directory.GetFileSystemEntries(Path.Combine(this.root, "unc")).Select(Path.GetFileName).ToArray());

			// The diagnostics service is built directly on a folder that was never created, and it
			// reports not supported.
			ISupportCheckResult missing = new FileShareDiagnosticsService(new FileShareClientConfiguration { FileShareUncPath = Path.Combine(this.root, "nothere") }, ServiceObjectLocator.GetService<IFileSystemService>(), new ListLog()).TestConnectivityAsync(default).Result;
			Assert.False(missing.IsSupported);
		}

		[Fact]
		public void ADeserializedConfigurationKeepsItsSettingsAndRunsAJob()
		{
			string unc = Path.Combine(this.root, "unc", "EDDS7");
			Directory.CreateDirectory(unc);
			var formatter = new BinaryFormatter();
			var stream = new MemoryStream();
			// CopySubDirectories is set to true so the round trip also carries a non-default flag.
			formatter.Serialize(stream, new FileShareClientConfiguration { FileShareUncPath = unc, CopySubDirectories = true });
			stream.Position = 0;

			ITransferClient client = this.FindClient((FileShareClientConfiguration)formatter.Deserialize(stream));
			Assert.Equal(unc, ((FileShareClientConfiguration)client.Configuration).FileShareUncPath);
			Assert.True(((FileShareClientConfiguration)client.Configuration).CopySubDirectories);
			File.WriteAllText(Path.Combine(this.root, "local", "a.txt"), "alpha");
			ITransferResult up = this.Run(client, TransferRequest.ForUploadJob(unc), null, Path.Combine(this.root, "local", "a.txt"));
			Assert.Equal(TransferStatus.Successful, up.Status);
		}

		private ITransferClient FindClient(FileShareClientConfiguration configuration)
		{
			// This sets the caller's configuration object itself before the lookup, so every
			// test's client gets one HTTP retry.
			configuration.MaxHttpRetryAttempts = 1;
			return StandInFixture.FindClient(this.host, configuration, WellKnownTransferClient.FileShare);
		}

		private ITransferResult Run(ITransferClient client, ITransferRequest request, List<ITransferIssue> issues, params string[] paths)
		{
			request.SubmitApmMetrics = false;
			request.Context = new TransferContext();
			// issues may be null, in which case the ?. skips recording.
			request.Context.TransferPathIssue += (s, e) => issues?.Add(e.Issue);
			using (ITransferJob job = client.CreateJobAsync(request).Result)
			{
				string fileShare = ((FileShareClientConfiguration)client.Configuration).FileShareUncPath;
				foreach (string path in paths)
				{
					// Upload paths are absolute local files. Download paths are joined onto the
					// share the client's configuration holds.
					string source = request.Direction == TransferDirection.Upload ? path : Path.Combine(fileShare, path);
					try
					{
						// When the request has no TargetPath, the share is used as the target.
						job.AddPath(new TransferPath(source) { TargetPath = request.TargetPath ?? fileShare });
					}
					catch (ArgumentException)
					{
						// The job refuses an upload's missing source.
						Assert.EndsWith("missing.txt", source);
					}
				}

				return job.CompleteAsync().Result;
			}
		}
	}
}
