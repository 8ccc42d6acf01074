// The file share client (part 003) from the transfer host (part 017): uploads files and folders
// into a workspace's file share (a folder of this machine, as the server or its stand-in names it), downloads them
// back, and checks the connection.
namespace TransferExample
{
	using System;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.FileShare;

	public static class FileShareCommands
	{
		private const string Usage = @"usage: Transfer.exe <command> <url> <user> <password> <workspaceId> ...
  fs-upload <file or folder>...            copies the paths into the workspace's file share
  fs-download <targetFolder> <name>...     copies the file share's files or folders (names relative to it) into the folder
  fs-check [<fileShareUncPath>]            support check (auto-configuration, diagnostics) and connection check
Arguments <setting>=<value> (e.g. overwrite-files=False) go into the client's configuration.";

		/// <summary>
		/// fs-upload and fs-download: a job of the file share client between this machine's folders and the
		/// workspace's file share (the auto-configured UNC path).
		/// </summary>
		public static int Transfer(string[] args)
		{
			bool upload = args[0] == "fs-upload";
			string[] settings = args.Where(x => x.Contains("=")).ToArray();
			args = args.Where(x => !x.Contains("=")).ToArray();
			if (args.Length < (upload ? 6 : 7))
			{
				Console.WriteLine(Usage);
				return 1;
			}

			using (RelativityTransferHost host = Clients.Host(args, new ConsoleLog(true, true, true)))
			{
				// The host passes the client over when its support check fails (e.g. a workspace that does not exist).
				ITransferClient client = Clients.Find(host, Configuration(null, settings), WellKnownTransferClient.FileShare);
				if (client == null)
				{
					return 2;
				}

				string fileShare = ((FileShareClientConfiguration)client.Configuration).FileShareUncPath;
				Console.WriteLine($"file share {fileShare}");
				string target = upload ? fileShare : Path.GetFullPath(args[5]);
				var context = new TransferContext();
				context.TransferPathIssue += (s, e) => Console.WriteLine($"issue: {e.Issue.Path?.SourcePath}: {e.Issue.Message} ({e.Issue.Attributes})");
				ITransferRequest request = upload ? TransferRequest.ForUploadJob(target, context) : TransferRequest.ForDownloadJob(target, context);
				request.SubmitApmMetrics = false;
				using (ITransferJob job = client.CreateJobAsync(request).Result)
				{
					foreach (string name in args.Skip(upload ? 5 : 6))
					{
						string source = upload ? Path.GetFullPath(name) : Path.Combine(fileShare, name);
						try
						{
							job.AddPath(new TransferPath(source) { TargetPath = target });
						}
						catch (ArgumentException e)
						{
							Console.WriteLine($"refused {source}: {e.Message}");
						}
					}

					ITransferResult result = job.CompleteAsync().Result;
					Console.WriteLine($"status {result.Status}: {result.TotalTransferredFiles} files, {result.TotalTransferredBytes} bytes transferred, {result.TotalFilesNotFound} not found, {result.TotalSkippedFiles} skipped, {result.RetryCount} retries, {result.Issues.Count} issues");
					return result.Status == TransferStatus.Successful ? 0 : 2;
				}
			}
		}

		/// <summary>
		/// fs-check: the client's support check (auto-configuration, then the diagnostics' write test) and its
		/// connection check, printing the check's messages; an explicit UNC path overrides the workspace's.
		/// </summary>
		public static int Check(string[] args)
		{
			string[] settings = args.Where(x => x.Contains("=")).ToArray();
			args = args.Where(x => !x.Contains("=")).ToArray();
			if (args.Length < 5)
			{
				Console.WriteLine(Usage);
				return 1;
			}

			using (RelativityTransferHost host = Clients.Host(args, new ConsoleLog(true, true, true)))
			try
			{
				ITransferClient client = Clients.Create(host, Configuration(args.Length > 5 ? Path.GetFullPath(args[5]) : null, settings));
				ISupportCheckResult support = client.SupportCheckAsync().Result;
				Console.WriteLine($"file share {((FileShareClientConfiguration)client.Configuration).FileShareUncPath}: supported {support.IsSupported} {support.ErrorMessage}");
				return Clients.ConnectionCheck(client) && support.IsSupported ? 0 : 2;
			}
			catch (AggregateException e) when (e.InnerException is TransferException)
			{
				Console.WriteLine($"error: {e.InnerException.Message}");
				return 2;
			}
		}

		/// <summary>The file share client's configuration (which names the client), with the settings.</summary>
		private static FileShareClientConfiguration Configuration(string fileShareUncPath, string[] settings)
		{
			var configuration = new FileShareClientConfiguration { FileNotFoundErrorsRetry = false, MaxHttpRetryAttempts = 1 };
			if (fileShareUncPath != null)
			{
				configuration.FileShareUncPath = fileShareUncPath;
			}

			foreach (string setting in settings)
			{
				configuration[setting.Substring(0, setting.IndexOf('='))] = setting.Substring(setting.IndexOf('=') + 1);
			}

			return configuration;
		}
	}
}
