// The file share client (part 003) found through the plug-in service (part 017): uploads files and folders
// into a workspace's file share (a folder of this machine, as the server or its stand-in names it), downloads them
// back, and checks the connection.
namespace TransferExample
{
	using System;
	using System.Collections.Generic;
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

			using (var plugins = new TransferClientPluginService(new ConsoleLog()))
			try
			{
				ITransferClient client = FindClient(plugins, args, null, settings);
				ISupportCheckResult support = client.SupportCheckAsync().Result;
				string fileShare = ((FileShareClientConfiguration)client.Configuration).FileShareUncPath;
				Console.WriteLine($"file share {fileShare}: supported {support.IsSupported} {support.ErrorMessage}");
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
			catch (AggregateException e) when (e.InnerException is TransferException)
			{
				// A workspace that does not exist or a wrong password stops the client's auto-configuration.
				Console.WriteLine($"error: {e.InnerException.Message}");
				return 2;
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

			using (var plugins = new TransferClientPluginService(new ConsoleLog()))
			try
			{
				ITransferClient client = FindClient(plugins, args, args.Length > 5 ? Path.GetFullPath(args[5]) : null, settings);
				ISupportCheckResult support = client.SupportCheckAsync().Result;
				Console.WriteLine($"file share {((FileShareClientConfiguration)client.Configuration).FileShareUncPath}: supported {support.IsSupported} {support.ErrorMessage}");
				var diagnostics = new DiagnosticsContext();
				diagnostics.DiagnosticMessage += (s, e) =>
				{
					if (!string.IsNullOrEmpty(e.Message))
					{
						Console.WriteLine($"check: {e.Message}");
					}
				};
				IConnectionCheckResult check = client.ConnectionCheckAsync(diagnostics).Result;
				Console.WriteLine($"connection check: {(check.IsSuccessful ? "passed" : "failed " + check.Message)}");
				return support.IsSupported && check.IsSuccessful ? 0 : 2;
			}
			catch (AggregateException e) when (e.InnerException is TransferException)
			{
				Console.WriteLine($"error: {e.InnerException.Message}");
				return 2;
			}
		}

		/// <summary>
		/// Finds the installed clients through the plug-in service and takes the file share client for the
		/// connection given by the arguments. The plug-in service's container owns the client and disposes of it.
		/// </summary>
		private static ITransferClient FindClient(TransferClientPluginService plugins, string[] args, string fileShareUncPath, string[] settings)
		{
			var connection = new RelativityConnectionInfo(new Uri(args[1]), new BasicAuthenticationCredential(args[2], args[3]), int.Parse(args[4]));
			var configuration = new FileShareClientConfiguration { FileNotFoundErrorsRetry = false, MaxHttpRetryAttempts = 1 };
			if (fileShareUncPath != null)
			{
				configuration.FileShareUncPath = fileShareUncPath;
			}

			foreach (string setting in settings)
			{
				configuration[setting.Substring(0, setting.IndexOf('='))] = setting.Substring(setting.IndexOf('=') + 1);
			}

			List<Lazy<ITransferClient, ITransferClientMetadata>> clients = plugins.Search(connection, configuration).ToList();
			Console.WriteLine("clients: " + string.Join(", ", clients.Select(x => $"{x.Metadata.Name} ({x.Metadata.DisplayName})")));
			ITransferClientMetadata chosen = new TransferClientStrategy(new[] { WellKnownTransferClient.FileShare }).GetSortedCandidates(connection, clients.Select(x => x.Metadata)).First();
			return clients.First(x => x.Metadata == chosen).Value;
		}

		/// <summary>The client's log: prints warnings, errors and the report the job writes when it ends.</summary>
		internal sealed class ConsoleLog : ITransferLog
		{
			public bool IsEnabled { get; set; } = true;
			public void Dispose() { }
			public void LogVerbose(string m, params object[] v) { }
			public void LogVerbose(Exception e, string m, params object[] v) { }
			public void LogDebug(string m, params object[] v) { }
			public void LogDebug(Exception e, string m, params object[] v) { }
			public void LogInformation(string m, params object[] v) => Print(m, false);
			public void LogInformation(Exception e, string m, params object[] v) => Print(m, false);
			public void LogWarning(string m, params object[] v) => Print(m, true);
			public void LogWarning(Exception e, string m, params object[] v) => Print(m, true);
			public void LogError(string m, params object[] v) => Print(m, true);
			public void LogError(Exception e, string m, params object[] v) => Print(m, true);
			public void LogFatal(string m, params object[] v) => Print(m, true);
			public void LogFatal(Exception e, string m, params object[] v) => Print(m, true);

			private static void Print(string message, bool always)
			{
				if (message.StartsWith("Transfer Report", StringComparison.Ordinal))
				{
					int end = message.IndexOf(" [Job", StringComparison.Ordinal);
					Console.WriteLine(end > 0 ? message.Substring(0, end) : message);
				}
				else if (always)
				{
					Console.WriteLine("log: " + message);
				}
			}
		}
	}
}
