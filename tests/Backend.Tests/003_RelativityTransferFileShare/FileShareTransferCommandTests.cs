/*
 * Drives FileShareTransferCommand inside a TransferEngineJob with NoServerServiceFactory,
 * downloading files from src into dst under a temp root. Run wires a TransferContext whose issue
 * handler records issues. The same handler writes late.txt when an issue names it and it is
 * absent, which lets the retry test create the source between attempts. The tests cover the
 * overwrite setting, date preservation and retry after an absent source.
 */
namespace Backend.Tests.RelativityTransferFileShare
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Threading;
	using Backend.Tests.RelativityTransfer;
	using Relativity.Transfer;
	using Relativity.Transfer.FileShare;
	using TransferExample;
	using Xunit;

	/// <summary>The file share command's rules, run by the core's engine job.</summary>
	public class FileShareTransferCommandTests : IDisposable
	{
		private readonly string root = Path.Combine(Path.GetTempPath(), "fileshare-" + Guid.NewGuid().ToString("N"));

		/// <summary>
		/// Both folders exist before every test. Write puts sources in src, and Run downloads into
		/// dst.
		/// </summary>
		public FileShareTransferCommandTests()
		{
			Directory.CreateDirectory(Path.Combine(this.root, "src"));
			Directory.CreateDirectory(Path.Combine(this.root, "dst"));
		}

		public void Dispose() => Directory.Delete(this.root, true);

		private string Target => Path.Combine(this.root, "dst");

		[Fact]
		public void OverwriteSettingKeepsOrReplacesAnExistingTarget()
		{
			string source = this.Write("a.txt", "new");
			// A target already in place with "old" content sets up the overwrite cases.
			File.WriteAllText(Path.Combine(this.Target, "a.txt"), "old");

			var issues = new List<ITransferIssue>();
			// With OverwriteFiles off, the file is skipped, counted in TotalSkippedFiles and
			// reported as an issue carrying the Overwrite flag.
			ITransferResult kept = this.Run(new FileShareClientConfiguration { OverwriteFiles = false, MaxJobRetryAttempts = 0 }, issues, new TransferPath(source));
			Assert.Equal("old", File.ReadAllText(Path.Combine(this.Target, "a.txt")));
			Assert.Equal(1, kept.TotalSkippedFiles);
			Assert.Contains(issues, i => i.Attributes.HasFlag(IssueAttributes.Overwrite) && i.Path.SourcePath == source);

			// This run has the same source and target as before, but with overwrite on the content
			// becomes "new".
			ITransferResult replaced = this.Run(new FileShareClientConfiguration { OverwriteFiles = true, MaxJobRetryAttempts = 0 }, null, new TransferPath(source));
			Assert.Equal("new", File.ReadAllText(Path.Combine(this.Target, "a.txt")));
			Assert.Equal(TransferStatus.Successful, replaced.Status);
		}

		[Fact]
		public void PreserveDatesSettingCopiesTheSourceTimes()
		{
			string source = this.Write("old.txt", "dated");
			// The time is local, and File.GetLastWriteTime reads back in local time, so the two
			// compare directly.
			var written = new DateTime(2001, 2, 3, 4, 5, 6);
			File.SetLastWriteTime(source, written);

			// Different TargetFileName values keep the two runs from writing the same target.
			this.Run(new FileShareClientConfiguration { PreserveDates = true, MaxJobRetryAttempts = 0 }, null, new TransferPath(source) { TargetFileName = "kept.txt" });
			this.Run(new FileShareClientConfiguration { PreserveDates = false, MaxJobRetryAttempts = 0 }, null, new TransferPath(source) { TargetFileName = "now.txt" });

			Assert.Equal(written, File.GetLastWriteTime(Path.Combine(this.Target, "kept.txt")));
			// Without preserved dates, the target's time is the copy time, so it is accepted if
			// newer than five minutes ago.
			Assert.True(File.GetLastWriteTime(Path.Combine(this.Target, "now.txt")) > DateTime.Now.AddMinutes(-5));
		}

		[Fact]
		public void RetryCopiesASourceThatAppearsAfterTheFirstAttempt()
		{
			// late.txt is deliberately not written here. The issue handler in Run creates it after
			// the first miss.
			string late = Path.Combine(this.root, "src", "late.txt");
			var issues = new List<ITransferIssue>();

			// The first attempt misses the file; it is written when the issue is published, so the
			// job's retry finds it.
			ITransferResult result = this.Run(
				new FileShareClientConfiguration { FileNotFoundErrorsRetry = true, MaxJobRetryAttempts = 2 },
				issues,
				new TransferPath(late));

			Assert.Equal("late", File.ReadAllText(Path.Combine(this.Target, "late.txt")));
			Assert.Equal(TransferStatus.Successful, result.Status);
			// One retry and a single Warning issue are expected: with FileNotFoundErrorsRetry on,
			// the first miss is reported as a warning rather than an error.
			Assert.Equal(1, result.RetryCount);
			Assert.True(Assert.Single(issues).Attributes.HasFlag(IssueAttributes.Warning));
		}

		/// <summary>Downloads the paths into the target folder through an engine job with the file share command.</summary>
		private ITransferResult Run(FileShareClientConfiguration configuration, List<ITransferIssue> issues, params TransferPath[] paths)
		{
			var context = new TransferContext();
			context.TransferPathIssue += (s, e) =>
			{
				issues?.Add(e.Issue);
				// The handler writes only when the file is absent and the name ends in late.txt,
				// so it writes at most once, and the other tests are unaffected.
				if (!File.Exists(e.Issue.Path.SourcePath) && e.Issue.Path.SourcePath.EndsWith("late.txt", StringComparison.Ordinal))
				{
					File.WriteAllText(e.Issue.Path.SourcePath, "late");
				}
			};
			var request = TransferRequest.ForDownload(paths, this.Target, context);
			request.SubmitApmMetrics = false;
			// The fixed strategy of 0 means retries start without waiting.
			request.RetryStrategy = RetryStrategies.CreateFixedTimeStrategy(0);
			var log = new ListLog();
			var service = new TransferJobService(request, configuration, log, CancellationToken.None);
			var command = new FileShareTransferCommand(log, request, service, ServiceObjectLocator.GetService<IFileSystemService>(), configuration);
			using (var job = new TransferEngineJob(log, request, service, configuration, new NoServerServiceFactory(), command))
			{
				job.StartAsync().Wait();
				job.AddPaths(request.Paths);
				return job.CompleteAsync().Result;
			}
		}

		private string Write(string name, string text)
		{
			string path = Path.Combine(this.root, "src", name);
			File.WriteAllText(path, text);
			return path;
		}
	}
}
