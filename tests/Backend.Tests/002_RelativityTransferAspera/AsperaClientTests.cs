/*
 * These tests run the Aspera transfer client end to end. Each test gets a fresh temp root holding
 * local and remote folders, plus a StandInServer with one workspace and a RelativityTransferHost
 * bound to it. FindClient sets explicit Aspera keys, where "aspera-host" is a file: URL of a
 * folder under the root, and asks the host for the Aspera client. Run then attaches a
 * TransferContext that gathers path issues, creates a job, adds the paths and blocks until the
 * result. Dispose disposes the host, then stops the server, and deletes the root last.
 */
namespace Backend.Tests.RelativityTransferAspera
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.Aspera;
	using ServerStandIn;
	using Xunit;

	/// <summary>
	/// Job X8: the Aspera client the transfer host makes, its credential from explicit Aspera keys,
	/// moving a folder to the FASP stand-in's host (a folder named by a file: URL) and back.
	/// </summary>
	[Collection(Backend.Tests.RelativityTransferClient.PluginSearchCollection.Name)]
	public class AsperaClientTests : IDisposable
	{
		/// <summary>
		/// The same id names the workspace the server holds and the one the host is made for.
		/// </summary>
		private const int WorkspaceId = 1000001;
		/// <summary>
		/// xUnit builds a new instance for each test, so each test works in its own uniquely named
		/// root.
		/// </summary>
		private readonly string root = Path.Combine(Path.GetTempPath(), "aspera-client-" + Guid.NewGuid().ToString("N"));
		private readonly StandInServer server;
		private readonly RelativityTransferHost host;

		public AsperaClientTests()
		{
			// local/sub must exist before the upload test writes big.bin into it.
			Directory.CreateDirectory(Path.Combine(this.root, "local", "sub"));
			Directory.CreateDirectory(Path.Combine(this.root, "remote"));
			// The server's data folder sits under the root, so deleting the root in Dispose
			// removes it too. The workspace's file share \\files\share\Aspera is the UNC prefix
			// the third test targets.
			this.server = StandInFixture.Start(Path.Combine(this.root, "data"), StandInFixture.OneWorkspace(WorkspaceId, "Demo", @"\\files\share\Aspera"));
			this.host = StandInFixture.Host(this.server, WorkspaceId);
		}

		public void Dispose()
		{
			this.host.Dispose();
			StandInFixture.Stop(this.server);
			Directory.Delete(this.root, true);
		}

		[Fact]
		public void UploadsAFolderAndDownloadsItBackWithAMissingFile()
		{
			string local = Path.Combine(this.root, "local");
			File.WriteAllText(Path.Combine(local, "a.txt"), "alpha");
			// 500,000 bytes of (i * 7) cut to a byte vary across the file, so the later
			// byte-for-byte comparison catches misplaced or truncated data.
			File.WriteAllBytes(Path.Combine(local, "sub", "big.bin"), Enumerable.Range(0, 500000).Select(i => (byte)(i * 7)).ToArray());
			string host = new Uri(Path.Combine(this.root, "remote")).AbsoluteUri;
			ITransferClient client = this.FindClient(host);

			// Each target path is rooted at the remote folder, so a.txt lands in remote/upload and
			// big.bin in remote/upload/sub.
			ITransferResult up = Run(client, TransferRequest.ForUploadJob("/upload"), null, new TransferPath(Path.Combine(local, "a.txt")) { TargetPath = "/upload" }, new TransferPath(Path.Combine(local, "sub", "big.bin")) { TargetPath = "/upload/sub" });
			Assert.Equal(TransferStatus.Successful, up.Status);
			// The credential's "url" secret equals the host setting, showing the explicit keys
			// became the client's credential.
			Assert.Equal(host, client.Configuration.Credential.GetSecretValue("url"));
			Assert.Equal("alpha", File.ReadAllText(Path.Combine(this.root, "remote", "upload", "a.txt")));

			string back = Path.Combine(this.root, "back");
			var issues = new List<ITransferIssue>();
			// Three downloads, of which /upload/missing.txt was never uploaded, so the job is
			// expected to fail while the other two still arrive.
			ITransferResult down = Run(
				client,
				TransferRequest.ForDownloadJob(back),
				issues,
				new TransferPath { Direction = TransferDirection.Download, SourcePath = "/upload/a.txt", TargetPath = back },
				new TransferPath { Direction = TransferDirection.Download, SourcePath = "/upload/sub/big.bin", TargetPath = Path.Combine(back, "sub") },
				new TransferPath { Direction = TransferDirection.Download, SourcePath = "/upload/missing.txt", TargetPath = back });
			Assert.Equal(File.ReadAllBytes(Path.Combine(local, "sub", "big.bin")), File.ReadAllBytes(Path.Combine(back, "sub", "big.bin")));
			Assert.Equal(TransferStatus.Failed, down.Status);
			Assert.Equal(2, down.TotalTransferredFiles);
			Assert.Equal(1, down.TotalFilesNotFound);
			// 500,000 bytes of big.bin plus the 5 bytes of "alpha"; the missing file adds nothing.
			Assert.Equal(500000 + 5, down.TotalTransferredBytes);
			ITransferIssue issue = Assert.Single(issues);
			Assert.Equal(4, issue.Code);
			Assert.True(issue.Attributes.HasFlag(IssueAttributes.FileNotFound));
			Assert.Equal("/upload/missing.txt", issue.Path.SourcePath);
		}

		[Fact]
		public void AHostThatNamesNoFolderFailsTheJobWithTheConnectionError()
		{
			// The "nothere" folder is never created, so the host URL points at nothing.
			ITransferClient client = this.FindClient(new Uri(Path.Combine(this.root, "nothere")).AbsoluteUri);
			var issues = new List<ITransferIssue>();
			ITransferResult result = Run(client, TransferRequest.ForUploadJob("/upload"), issues);

			Assert.Equal(TransferStatus.Failed, result.Status);
			Assert.Equal(14, Assert.Single(issues).Code);
			Assert.Contains("Unable to connect to the host", issues[0].Message);
		}

		[Fact]
		public void AUncTargetUnderTheWorkspacesFileShareIsResolvedByItsDocRootLevels()
		{
			File.WriteAllText(Path.Combine(this.root, "local", "a.txt"), "alpha");
			ITransferClient client = this.FindClient(new Uri(Path.Combine(this.root, "remote")).AbsoluteUri);
			// With 2 levels, the target \\files\share\Aspera\EDDS1\docs is expected under
			// remote/share/Aspera/EDDS1/docs: only the server name "files" is dropped.
			client.Configuration["aspera-doc-root-levels"] = "2";
			ITransferResult result = Run(client, TransferRequest.ForUploadJob(@"\\files\share\Aspera\EDDS1\docs"), null, new TransferPath(Path.Combine(this.root, "local", "a.txt")) { TargetPath = @"\\files\share\Aspera\EDDS1\docs" });

			Assert.Equal(TransferStatus.Successful, result.Status);
			Assert.Equal("alpha", File.ReadAllText(Path.Combine(this.root, "remote", "share", "Aspera", "EDDS1", "docs", "a.txt")));
		}

		private static ITransferResult Run(ITransferClient client, ITransferRequest request, List<ITransferIssue> issues, params TransferPath[] paths)
		{
			// Metrics are switched off so the job posts nothing to the server's APM routes.
			request.SubmitApmMetrics = false;
			request.Context = new TransferContext();
			// The handler uses ?. so callers that do not check issues can pass null.
			request.Context.TransferPathIssue += (s, e) => issues?.Add(e.Issue);
			// .Result blocks the test thread until the job is created and, below, until it
			// completes; disposing the job follows its completion.
			using (ITransferJob job = client.CreateJobAsync(request).Result)
			{
				foreach (TransferPath path in paths)
				{
					job.AddPath(path);
				}

				return job.CompleteAsync().Result;
			}
		}

		private ITransferClient FindClient(string host)
		{
			// Retries are kept to MaxJobRetryAttempts 0 and MaxHttpRetryAttempts 1.
			var configuration = new AsperaClientConfiguration { MaxJobRetryAttempts = 0, MaxHttpRetryAttempts = 1 };
			configuration["aspera-host"] = host;
			configuration["aspera-account-username"] = "aspera";
			configuration["aspera-account-password"] = "secret";
			return StandInFixture.FindClient(this.host, configuration, WellKnownTransferClient.Aspera);
		}
	}
}
