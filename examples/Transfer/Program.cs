// Example of the transfer area: a transfer job of the core's engine (TransferEngineJob) copying local files
// to a target folder, printing the request's context events, the job's totals and the report it logs.
namespace TransferExample
{
	using System;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using Relativity.Transfer;

	public static class Program
	{
		public static int Main(string[] args)
		{
			// With no arguments the switch sees null, matches no case and falls through to the
			// copy check below, which prints the usage and returns 1.
			switch (args.Length > 0 ? args[0] : null)
			{
				case "enumerate":
					return EnumerateCommand.Run(args);
				case "workspace": case "storage": case "client": case "settings": case "lookups": case "login": case "kepler": case "staging": case "apm": case "check":
					return ServerCommands.Run(args);
				case "fs-upload": case "fs-download": return FileShareCommands.Transfer(args);
				case "fs-check": return FileShareCommands.Check(args);
				case "az-upload": case "az-download": case "az-list": case "az-create": return AzureCommands.Run(args);
				case "http-upload": case "http-download": case "http-check": return HttpCommands.Run(args);
				case "aspera-upload": return AsperaCommands.Run(args);
			}

			// The copy command needs a target folder and at least one file, so three arguments at
			// least, e.g. "copy out a.txt".
			if (args.Length < 3 || args[0] != "copy")
			{
				Console.WriteLine("usage: Transfer.exe copy <targetFolder> <file>...");
				return 1;
			}

			var context = new TransferContext();
			// The same context goes into the request, so these handlers print each status change
			// of the request and each path issue the command registers.
			context.TransferRequest += (s, e) => Console.WriteLine($"request {e.Status}");
			context.TransferPathIssue += (s, e) => Console.WriteLine($"issue: {e.Issue.Path?.SourcePath}: {e.Issue.Message}");
			// The target folder is made absolute here and again for every path's TargetPath, so a
			// relative folder such as "out" resolves against the current directory in both places.
			var request = TransferRequest.ForUploadJob(Path.GetFullPath(args[1]), context);
			request.SubmitApmMetrics = false;
			var configuration = new ClientConfiguration { MaxJobRetryAttempts = 0 };
			// Only the job's report is printed: warnings and errors are off, and information
			// messages other than the report never print.
			var log = new ConsoleLog(true, false, false);
			// This one service instance goes to both the job and the command, which adds each
			// copied file's bytes to its statistics.
			var service = new TransferJobService(request, configuration, log, CancellationToken.None);
			// NoServerServiceFactory lets the engine job run with no server behind it.
			using (var job = new TransferEngineJob(log, request, service, configuration, new NoServerServiceFactory(), new CopyCommand(log, request, service, configuration)))
			{
				// Wait rethrows a failed start as an AggregateException, which leaves Main
				// uncaught.
				job.StartAsync().Wait();
				foreach (string file in args.Skip(2))
				{
					try
					{
						var source = new FileInfo(file);
						// A missing file is still added with zero bytes, so OnExecute reports it
						// as FileNotFound instead of AddPath refusing it; a 1,024-byte file gets
						// Bytes 1024.
						job.AddPath(new TransferPath(source.FullName) { TargetPath = Path.GetFullPath(args[1]), Bytes = source.Exists ? source.Length : 0 });
					}
					catch (ArgumentException e)
					{
						// Only the refused file is skipped; the loop goes on with the rest.
						Console.WriteLine($"refused {file}: {e.Message}");
					}
				}

				ITransferResult result = job.CompleteAsync().Result;
				Console.WriteLine($"status {result.Status}: {result.TotalTransferredFiles} files, {result.TotalTransferredBytes} bytes transferred, {result.Issues.Count} issues");
				// Exit code 0 needs the Successful status; any other status returns 2.
				return result.Status == TransferStatus.Successful ? 0 : 2;
			}
		}
	}

	/// <summary>The client's part of the job: copies one path into its target folder; a missing source is an issue.</summary>
	public sealed class CopyCommand : TransferPathCommandBase
	{
		/// <summary>
		/// The base class gets its file system service from the service locator, not from a
		/// parameter.
		/// </summary>
		public CopyCommand(ITransferLog log, ITransferRequest request, ITransferJobService service, ClientConfiguration configuration)
			: base(log, request, service, ServiceObjectLocator.GetService<IFileSystemService>(), configuration)
		{
		}

		protected override TransferPathResult OnExecute(TransferPath path, CancellationToken token)
		{
			var result = new TransferPathResult { Path = path, StartTime = DateTime.Now };
			if (!this.FileSystemService.FileExists(path.SourcePath))
			{
				// The issue carries FileNotFound together with whichever warning or error
				// attribute the base class chooses.
				this.RegisterIssue(new TransferIssue { Attributes = IssueAttributes.FileNotFound | this.GetWarningErrorAttribute(), Path = path, Message = "missing" });
				result.Status = TransferPathStatus.FileNotFound;
			}
			else
			{
				// The file keeps its own name inside the target folder: source C:\in\a.txt with
				// TargetPath C:\out gives C:\out\a.txt.
				string target = Path.Combine(path.TargetPath, Path.GetFileName(path.SourcePath));
				// The folder is created first so the copy does not fail on a missing target
				// folder.
				this.FileSystemService.CreateDirectory(path.TargetPath);
				this.FileSystemService.CopyFile(path.SourcePath, target, this.OverwriteFiles);
				// The byte count is read back from the copy, not taken from the path's Bytes.
				result.BytesTransferred = this.FileSystemService.GetFileLength(target);
				this.JobService.Statistics.TotalTransferredBytes += result.BytesTransferred;
				result.Status = TransferPathStatus.Successful;
			}

			result.EndTime = DateTime.Now;
			return result;
		}
	}

	/// <summary>
	/// The server's services, which this example runs without: the job's data-rate look-ups pass the
	/// configured rates unchanged, and nothing else is looked up.
	/// </summary>
	public sealed class NoServerServiceFactory : IRelativityServiceFactory, ITargetRateValidator, ITargetRateThrottler
	{
		public RelativityConnectionInfo ConnectionInfo { get; } = new RelativityConnectionInfo();
		public int MaxRetryAttempts { get; set; }
		public double TimeoutSeconds { get; set; }
		public IPathValidationProvider PathValidationProvider { get; } = new PathValidationProvider();
		public ITargetRateValidator CreateTargetRateValidator() => this;
		public ITargetRateThrottler CreateTargetRateThrottler() => this;
		/// <summary>
		/// Rate validation accepts every value.
		/// </summary>
		public void Validate(int minRateMbps, int targetRateMbps) { }
		public void Validate(ClientConfiguration configuration) { }
		public void ThrottleToMaxAllowedValue(ClientConfiguration configuration) { }
		/// <summary>
		/// The configured rate passes through unchanged: 100 gives 100.
		/// </summary>
		public int ThrottleToMaxAllowedValue(int targetRateMbps) => targetRateMbps;
		/// <summary>
		/// Any service a job asks for from here on throws NotSupportedException.
		/// </summary>
		public ICredentialService CreateCredentialService() => throw new NotSupportedException();
		public IApmMetricsService CreateApmMetricsService() => throw new NotSupportedException();
		public IInstanceDetailsService CreateInstanceDetailsService() => throw new NotSupportedException();
		public IRelativityManagerService CreateRelativityManagerService(IUserManagerService service) => throw new NotSupportedException();
		public IRelativityManagerService CreateRelativityManagerService(IUserManagerService service, ClientConfiguration configuration) => throw new NotSupportedException();
		public IResourcePoolService CreateResourcePoolService() => throw new NotSupportedException();
		public IResourceServerService CreateResourceServerService() => throw new NotSupportedException();
		public IUserManagerService CreateUserManagerService() => throw new NotSupportedException();
		public IUserManagerService CreateUserManagerService(ClientConfiguration configuration) => throw new NotSupportedException();
		public IWorkspaceService CreateWorkspaceService() => throw new NotSupportedException();
		public IFileShareService CreateFileShareService(int fileShareId) => throw new NotSupportedException();
		public IInstanceSettingService CreateInstanceSettingService() => throw new NotSupportedException();
	}
}
