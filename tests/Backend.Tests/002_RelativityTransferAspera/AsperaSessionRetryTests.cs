/*
 * Uploads three local files with the Aspera command under the core engine job, and removes the
 * remote folder partway through. A progress handler deletes the folder once a.txt succeeds, so the
 * later files fail and the session breaks. The retry handler recreates the folder, so the job's
 * one allowed retry can finish the upload. The test checks three things: the job ends Successful,
 * RetryCount is 1, and c.txt arrives under remote/up.
 */
namespace Backend.Tests.RelativityTransferAspera
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Threading;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.Aspera;
	using TransferExample;
	using Xunit;

	/// <summary>The Aspera command's rule for a session that fails mid-job: it is ended, and the job's retry opens a new one.</summary>
	public class AsperaSessionRetryTests : IDisposable
	{
		/// <summary>
		/// The GUID in "N" format (32 hex digits, no hyphens) gives each test instance its own temp
		/// root.
		/// </summary>
		private readonly string root = Path.Combine(Path.GetTempPath(), "aspera-retry-" + Guid.NewGuid().ToString("N"));

		/// <summary>
		/// The test creates remote inside the root before anything else, so this recursive delete
		/// finds the root.
		/// </summary>
		public void Dispose() => Directory.Delete(this.root, true);

		[Fact]
		public void ARetryAfterTheSessionLostItsHostMidJobOpensANewSession()
		{
			string remote = Path.Combine(this.root, "remote");
			Directory.CreateDirectory(remote);
			Directory.CreateDirectory(Path.Combine(this.root, "local"));
			var paths = new List<TransferPath>();
			foreach (string name in new[] { "a.txt", "b.txt", "c.txt" })
			{
				// Each file's content is its own name, so the final read can tell the three files
				// apart.
				File.WriteAllText(Path.Combine(this.root, "local", name), name);
				paths.Add(new TransferPath(Path.Combine(this.root, "local", name)) { TargetPath = "/up" });
			}

			// The host's folder goes once a.txt is through, so the session fails on b.txt and c.txt finds it
			// ended; it is back for the retry.
			var context = new TransferContext();
			context.TransferPathProgress += (s, e) =>
			{
				// The Exists check keeps Directory.Delete from throwing if another a.txt success
				// event arrives after the folder is already gone.
				if (e.Result.Status == TransferPathStatus.Successful && e.Result.Path.SourcePath.EndsWith("a.txt", StringComparison.Ordinal) && Directory.Exists(remote))
				{
					Directory.Delete(remote, true);
				}
			};
			// The folder is recreated when the retry event fires, so the retried paths have
			// somewhere to land.
			context.TransferJobRetry += (s, e) => Directory.CreateDirectory(remote);
			var request = TransferRequest.ForUpload(paths, "/up", context);
			request.SubmitApmMetrics = false;
			// A fixed-time strategy of 0 makes the retry start without waiting.
			request.RetryStrategy = RetryStrategies.CreateFixedTimeStrategy(0);
			// The credential's url is the remote folder's file URI from Uri.AbsoluteUri. The
			// assertion that RetryCount is 1 rests on MaxJobRetryAttempts being 1.
			var configuration = new AsperaClientConfiguration
			{
				Credential = new Credential(1, "Manual", "Aspera", new Dictionary<string, string> { { "url", new Uri(remote).AbsoluteUri }, { "accountName", "aspera" }, { "accountPassword", "secret" } }),
				MaxJobParallelism = 1,
				MaxJobRetryAttempts = 1,
			};
			var log = new ListLog();
			var service = new TransferJobService(request, configuration, log, CancellationToken.None);
			var command = new AsperaTransferCommand(log, request, service, ServiceObjectLocator.GetService<IFileSystemService>(), configuration);
			using (var job = new TransferEngineJob(log, request, service, configuration, new NoServerServiceFactory(), command))
			{
				// StartAsync must finish before paths are added. CompleteAsync waits for every
				// path and any retry.
				job.StartAsync().Wait();
				job.AddPaths(request.Paths);
				ITransferResult result = job.CompleteAsync().Result;

				Assert.Equal(TransferStatus.Successful, result.Status);
				Assert.Equal(1, result.RetryCount);
				// The path's TargetPath "/up" becomes the up folder under remote.
				Assert.Equal("c.txt", File.ReadAllText(Path.Combine(remote, "up", "c.txt")));
			}
		}
	}
}
