// The file share client (part 003) found through the plug-in service (part 017): uploads files and folders
// into a file share that is a folder of this machine, downloads them back, and checks the connection.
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
		/// <summary>
		/// fs-upload &lt;fileShare&gt; &lt;file or folder&gt;...: copies the paths into the file share's folder.
		/// fs-download &lt;fileShare&gt; &lt;targetFolder&gt; &lt;name&gt;...: copies the file share's files or folders (names
		/// relative to the file share) into the target folder.
		/// </summary>
		public static int Transfer(string[] args)
		{
			bool upload = args[0] == "fs-upload";
			if (args.Length < (upload ? 3 : 4))
			{
				Console.WriteLine("usage: Transfer.exe fs-upload <fileShare> <file or folder>...");
				Console.WriteLine("       Transfer.exe fs-download <fileShare> <targetFolder> <name>...");
				return 1;
			}

			string fileShare = Path.GetFullPath(args[1]);
			string target = upload ? fileShare : Path.GetFullPath(args[2]);
			using (var plugins = new TransferClientPluginService(new ConsoleLog()))
			{
				ITransferClient client = FindClient(plugins, fileShare);
				var context = new TransferContext();
				context.TransferPathIssue += (s, e) => Console.WriteLine($"issue: {e.Issue.Path?.SourcePath}: {e.Issue.Message} ({e.Issue.Attributes})");
				ITransferRequest request = upload ? TransferRequest.ForUploadJob(target, context) : TransferRequest.ForDownloadJob(target, context);
				request.SubmitApmMetrics = false;
				using (ITransferJob job = client.CreateJobAsync(request).Result)
				{
					foreach (string name in args.Skip(upload ? 2 : 3))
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
		/// fs-check &lt;fileShare&gt;: the client's support check (auto-configuration, then the diagnostics'
		/// write test) and its connection check, printing the check's messages.
		/// </summary>
		public static int Check(string[] args)
		{
			if (args.Length < 2)
			{
				Console.WriteLine("usage: Transfer.exe fs-check <fileShare>");
				return 1;
			}

			using (var plugins = new TransferClientPluginService(new ConsoleLog()))
			{
				ITransferClient client = FindClient(plugins, Path.GetFullPath(args[1]));
				ISupportCheckResult support = client.SupportCheckAsync().Result;
				Console.WriteLine($"support: {support.IsSupported} {support.ErrorMessage}");
				Console.WriteLine($"fileshare-unc-path: {((IDictionary<string, object>)client.Configuration)["fileshare-unc-path"]}");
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
		}

		/// <summary>
		/// Finds the installed clients through the plug-in service and takes the file share client, set to the
		/// given file share (the UNC setting); the connection is the admin workspace's, which needs no server.
		/// The plug-in service's container owns the client and disposes of it with itself.
		/// </summary>
		private static ITransferClient FindClient(TransferClientPluginService plugins, string fileShare)
		{
			var connection = new RelativityConnectionInfo(new Uri("http://localhost/"), new BasicAuthenticationCredential("user", "password"), Workspace.AdminWorkspaceId);
			var configuration = new FileShareClientConfiguration { FileShareUncPath = fileShare, FileNotFoundErrorsRetry = false };
			List<Lazy<ITransferClient, ITransferClientMetadata>> clients = plugins.Search(connection, configuration).ToList();
			Console.WriteLine("clients: " + string.Join(", ", clients.Select(x => $"{x.Metadata.Name} ({x.Metadata.DisplayName})")));
			ITransferClientMetadata chosen = new TransferClientStrategy(new[] { WellKnownTransferClient.FileShare }).GetSortedCandidates(connection, clients.Select(x => x.Metadata)).First();
			return clients.First(x => x.Metadata == chosen).Value;
		}

		/// <summary>The client's log: prints warnings, errors and the report the job writes when it ends.</summary>
		private sealed class ConsoleLog : ITransferLog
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
