// The Aspera client (part 002) from the transfer host (part 017), by its configuration (the host's strategy would
// pass it over: its support check needs the ascp program and an SSH server): uploads a folder to the Aspera
// host and downloads it back. The credential comes from explicit Aspera keys (the auto-config's aspera-host,
// aspera-account-username and aspera-account-password settings). The FASP engine is the stand-in
// stubs/AsperaTransfer, whose "remote" host is a folder of this machine named by a file: URL.
namespace TransferExample
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.Aspera;

	public static class AsperaCommands
	{
		private const string Usage = @"usage: Transfer.exe aspera-upload <url> <user> <password> <workspaceId> <remoteFolder> <localFolder> [<downloadFolder> [<remoteName>...]]
    aspera-host=<file:///folder> aspera-account-username=<name> aspera-account-password=<password> [<setting>=<value>...]
  uploads the local folder into the remote folder, then downloads its files (and the named remote files) back";

		/// <summary>
		/// aspera-upload: a job of the Aspera client from the local folder to the remote folder, then, when a
		/// download folder is given, one back from the remote folder.
		/// </summary>
		public static int Run(string[] args)
		{
			string[] settings = args.Where(x => x.Contains("=")).ToArray();
			args = args.Where(x => !x.Contains("=")).ToArray();
			if (args.Length < 7)
			{
				Console.WriteLine(Usage);
				return 1;
			}

			var configuration = new AsperaClientConfiguration { MaxJobRetryAttempts = 0, MaxHttpRetryAttempts = 1 };
			foreach (string setting in settings)
			{
				configuration[setting.Substring(0, setting.IndexOf('='))] = setting.Substring(setting.IndexOf('=') + 1);
			}

			using (RelativityTransferHost host = Clients.Host(args, new ConsoleLog(true, true, true)))
			try
			{
				ITransferClient client = Clients.Create(host, configuration);
				if (client == null)
				{
					return 3;
				}

				string remote = args[5].TrimEnd('/');
				string local = Path.GetFullPath(args[6]);
				List<TransferPath> uploaded = new List<TransferPath>();
				// The client's local enumerator keeps the folder and its sub-folders under the remote folder.
				var context = new PathEnumeratorContext(configuration, local, remote, PathEnumeratorOption.AllDirectories);
				int status = Run(client, TransferRequest.ForUploadJob(remote), client.CreatePathEnumerator(true).EnumerateAsync(context).Result.Paths, uploaded);
				if (args.Length < 8)
				{
					return status;
				}

				string back = Path.GetFullPath(args[7]);
				IEnumerable<TransferPath> downloads = uploaded.Select(x => new TransferPath { Direction = TransferDirection.Download, SourcePath = x.TargetPath + "/" + Path.GetFileName(x.SourcePath), TargetPath = back + RelativeFolder(local, x.SourcePath) })
					.Concat(args.Skip(8).Select(name => new TransferPath { Direction = TransferDirection.Download, SourcePath = remote + "/" + name.TrimStart('/'), TargetPath = back }));
				return Math.Max(status, Run(client, TransferRequest.ForDownloadJob(back), downloads, new List<TransferPath>()));
			}
			catch (Exception e) when (e is TransferException || e.InnerException is TransferException)
			{
				// The auto-configuration finds no credential (an Aspera key missing), or the session fails (a host that names no folder).
				Console.WriteLine($"error: {(e as TransferException ?? e.InnerException).Message}");
				return 2;
			}
		}

		private static int Run(ITransferClient client, ITransferRequest request, IEnumerable<TransferPath> paths, List<TransferPath> added)
		{
			request.SubmitApmMetrics = false;
			request.Context = new TransferContext();
			request.Context.TransferPathProgress += (s, e) =>
			{
				if (e.Result.Status != TransferPathStatus.Transferring)
				{
					Console.WriteLine($"  {e.Result.Status}: {e.Result.Path.SourcePath} ({e.Result.BytesTransferred} bytes)");
				}
			};
			request.Context.TransferPathIssue += (s, e) => Console.WriteLine($"  issue {e.Issue.Code} ({e.Issue.Attributes}): {e.Issue.Path?.SourcePath}: {e.Issue.Message}");
			Console.WriteLine($"{request.Direction} {request.TargetPath}");
			using (ITransferJob job = client.CreateJobAsync(request).Result)
			{
				foreach (TransferPath path in paths)
				{
					try
					{
						job.AddPath(path);
						added.Add(path);
					}
					catch (ArgumentException e)
					{
						Console.WriteLine($"refused {path.SourcePath}: {e.Message}");
					}
				}

				ITransferResult result = job.CompleteAsync().Result;
				Console.WriteLine($"status {result.Status}: {result.TotalTransferredFiles} files, {result.TotalTransferredBytes} bytes transferred, {result.TotalFilesNotFound} not found, {result.Issues.Count} issues");
				return result.Status == TransferStatus.Successful ? 0 : 2;
			}
		}

		/// <summary>The file's folder below the local folder, with forward slashes ("" at the top).</summary>
		private static string RelativeFolder(string local, string file)
		{
			string folder = Path.GetDirectoryName(file);
			return folder.StartsWith(local, StringComparison.Ordinal) ? folder.Substring(local.Length).Replace('\\', '/') : string.Empty;
		}
	}
}
