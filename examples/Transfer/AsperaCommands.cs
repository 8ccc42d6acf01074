// The Aspera client's jobs (part 002): the client is found by the plug-in discovery (part 017) among the
// transfer assemblies beside this program, configured with explicit Aspera keys (the credential auto-config),
// then uploads a folder to the Aspera host and, when asked, downloads it back. The FASP engine is the
// stand-in stubs/AsperaTransfer, whose "remote" host is a folder of this machine named by a file: URL.
namespace TransferExample
{
	using System;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;

	public static class AsperaCommands
	{
		/// <summary>aspera-upload &lt;hostUrl&gt; &lt;user&gt; &lt;password&gt; &lt;remoteFolder&gt; &lt;localFolder&gt; [&lt;downloadFolder&gt;] [&lt;extraFile&gt;...]</summary>
		public static int Run(string[] args)
		{
			if (args.Length < 6)
			{
				Console.WriteLine("usage: Transfer.exe aspera-upload <hostUrl> <user> <password> <remoteFolder> <localFolder> [<downloadFolder>] [<extraFile>...]");
				return 1;
			}

			// No server is asked more than once: its instance settings are optional (a failed look-up leaves the rates as set).
			var configuration = new ClientConfiguration { MaxJobRetryAttempts = 0, MaxHttpRetryAttempts = 0 };
			configuration["aspera-host"] = args[1];
			configuration["aspera-account-username"] = args[2];
			configuration["aspera-account-password"] = args[3];

			// The server is not asked for a workspace: the admin workspace needs none, and the explicit keys give the credential.
			var connectionInfo = new RelativityConnectionInfo(new Uri(Environment.GetEnvironmentVariable("RELATIVITY_URL") ?? "http://localhost:1/"), new BasicAuthenticationCredential("example", "example"), Workspace.AdminWorkspaceId);
			var log = new NullTransferLog();
			var plugins = new TransferClientPluginService(log);
			var found = plugins.Search(connectionInfo, configuration).FirstOrDefault(x => x.Metadata.Client == WellKnownTransferClient.Aspera);
			if (found == null)
			{
				Console.WriteLine("no Aspera client found beside the program");
				return 3;
			}

			using (ITransferClient client = found.Value)
			{
				Console.WriteLine($"client {client.DisplayName} ({found.Metadata.Id}): {found.Metadata.Description}");
				string remote = args[4];
				string local = Path.GetFullPath(args[5]);
				var upload = TransferRequest.ForUploadJob(remote, CreateContext());
				upload.SubmitApmMetrics = false;
				var files = Directory.GetFiles(local, "*", SearchOption.AllDirectories).Concat(args.Skip(7).Select(Path.GetFullPath));
				upload.AddPaths(files.Select(file => new TransferPath(file) { TargetPath = remote.TrimEnd('/') + RelativeFolder(local, file) }).ToList());

				int status = Print("upload", client.TransferAsync(upload).Result);
				if (args.Length < 7)
				{
					return status;
				}

				var download = TransferRequest.ForDownloadJob(Path.GetFullPath(args[6]), CreateContext());
				download.SubmitApmMetrics = false;
				download.AddPaths(upload.Paths.Where(x => File.Exists(x.SourcePath)).Select(x => new TransferPath
				{
					Direction = TransferDirection.Download,
					SourcePath = x.TargetPath + "/" + Path.GetFileName(x.SourcePath),
					TargetPath = Path.GetFullPath(args[6]) + RelativeFolder(local, x.SourcePath),
				}).ToList());

				return Math.Max(status, Print("download", client.TransferAsync(download).Result));
			}
		}

		/// <summary>The file's folder below the local folder, with forward slashes ("" at the top).</summary>
		private static string RelativeFolder(string local, string file)
		{
			string folder = Path.GetDirectoryName(file);
			return folder.StartsWith(local, StringComparison.Ordinal) ? folder.Substring(local.Length).Replace('\\', '/') : string.Empty;
		}

		private static TransferContext CreateContext()
		{
			var context = new TransferContext();
			context.TransferPathProgress += (s, e) =>
			{
				if (e.Result.Status != TransferPathStatus.Transferring)
				{
					Console.WriteLine($"  {e.Result.Status}: {e.Result.Path.SourcePath} ({e.Result.BytesTransferred} bytes)");
				}
			};
			context.TransferPathIssue += (s, e) => Console.WriteLine($"  issue {e.Issue.Code} [{e.Issue.Attributes}]: {e.Issue.Path?.SourcePath}: {e.Issue.Message}");
			return context;
		}

		private static int Print(string name, ITransferResult result)
		{
			Console.WriteLine($"{name} {result.Status}: {result.TotalTransferredFiles} files, {result.TotalTransferredBytes} bytes transferred, {result.TotalFilesNotFound} not found, {result.Issues.Count} issues");
			return result.Status == TransferStatus.Successful ? 0 : 2;
		}
	}
}
