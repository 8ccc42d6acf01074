/*
 * Runs a copy job through TransferEngineJob with no server behind it and checks the copied files,
 * totals, events and report. A second test saves paths straight into TransferJobService and reads
 * back its statistics. The job's pieces share one request, configuration, log and job service, and
 * the job needs Start, then AddPaths, then Complete. Each test instance gets its own temp root
 * with src and dst folders, deleted on Dispose.
 */
namespace Backend.Tests.RelativityTransfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using Relativity.Transfer;
	using TransferExample;
	using Xunit;

	public class TransferEngineTests : IDisposable
	{
		private readonly string root = Path.Combine(Path.GetTempPath(), "engine-" + Guid.NewGuid().ToString("N"));

		public TransferEngineTests()
		{
			Directory.CreateDirectory(Path.Combine(this.root, "src"));
			Directory.CreateDirectory(Path.Combine(this.root, "dst"));
		}

		public void Dispose() => Directory.Delete(this.root, true);

		[Fact]
		public void JobCopiesPathsCountsTotalsAndPublishesEvents()
		{
			// 5 + 9 bytes, which gives the expected total of 14.
			string a = this.Write("a.txt", "hello"), b = this.Write("b.txt", "transfer!");
			// This file is never created.
			string missing = Path.Combine(this.root, "src", "missing.txt");
			string target = Path.Combine(this.root, "dst");
			var context = new TransferContext();
			var requestEvents = new List<TransferRequestStatus>();
			var issues = new List<ITransferIssue>();
			context.TransferRequest += (s, e) => requestEvents.Add(e.Status);
			context.TransferPathIssue += (s, e) => issues.Add(e.Issue);
			var request = TransferRequest.ForUpload(new[] { new TransferPath(a), new TransferPath(b), new TransferPath(missing) }, target, context);
			request.SubmitApmMetrics = false;
			// No job retries, no not-found retries and no up-front source check, so the missing
			// file reaches the copy step and is counted as not found.
			var configuration = new ClientConfiguration { MaxJobRetryAttempts = 0, FileNotFoundErrorsRetry = false, ValidateSourcePaths = false };
			var log = new ListLog();

			ITransferResult result;
			var service = new TransferJobService(request, configuration, log, CancellationToken.None);
			using (var job = new TransferEngineJob(log, request, service, configuration, new NoServerServiceFactory(), new CopyCommand(log, request, service, configuration)))
			{
				// Start has to run before paths are added, and Complete waits for the copies and
				// gives the result.
				job.StartAsync().Wait();
				job.AddPaths(request.Paths);
				result = job.CompleteAsync().Result;
			}

			Assert.Equal("hello", File.ReadAllText(Path.Combine(target, "a.txt")));
			Assert.Equal("transfer!", File.ReadAllText(Path.Combine(target, "b.txt")));
			Assert.Equal(2, result.TotalTransferredFiles);
			Assert.Equal(14, result.TotalTransferredBytes);
			Assert.Equal(1, result.TotalFilesNotFound);
			// One missing file is enough for the whole job to end Failed, even though two files
			// copied.
			Assert.Equal(TransferStatus.Failed, result.Status);
			Assert.Equal(new[] { TransferRequestStatus.Started, TransferRequestStatus.Ended }, requestEvents.ToArray());
			Assert.Contains(issues, i => i.Path.SourcePath == missing && i.Attributes.HasFlag(IssueAttributes.FileNotFound));
			Assert.Contains(log.Messages, m => m.Contains("Transfer Report") && m.Contains("Status: Failed"));
		}

		[Fact]
		public void SavingMemoryModeCountsADirectoryAsNoFile()
		{
			var service = new TransferJobService(new TransferRequest(), new ClientConfiguration { SavingMemoryMode = true }, new ListLog(), CancellationToken.None);
			// Saved as successful, but a directory adds nothing to the file or byte totals.
			service.Save(new JobTransferPath { Path = new TransferPath(Path.Combine(this.root, "src")) { PathAttributes = TransferPathAttributes.Directory }, Status = TransferPathStatus.Successful });
			service.Save(new JobTransferPath { Path = new TransferPath(this.Write("a.txt", "hello")) { Bytes = 5 }, Status = TransferPathStatus.Successful, BytesTransferred = 5 });

			ITransferStatistics statistics = service.CalculateStatistics();

			// Only a.txt counts: 1 requested file, 1 transferred, 5 bytes.
			Assert.Equal((1L, 1L, 5L), (statistics.TotalRequestFiles, statistics.TotalTransferredFiles, statistics.TotalRequestBytes));
		}

		private string Write(string name, string text)
		{
			string path = Path.Combine(this.root, "src", name);
			File.WriteAllText(path, text);
			return path;
		}
	}
}
