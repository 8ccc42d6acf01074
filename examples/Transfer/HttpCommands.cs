// The HTTP ("web") client (part 016) from the transfer host (part 017): uploads files in chunks into a
// workspace's default file share (each under a new GUID name), downloads such files back by their GUIDs, and checks
// the connection, against the server or its stand-in.
namespace TransferExample
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer;
	using Relativity.Transfer.Http;

	public static class HttpCommands
	{
		private static bool legacy;

		private const string Usage = @"usage: Transfer.exe <command> [--legacy] <url> <user> <password> <workspaceId> ...
  http-upload <chunkBytes> <file or folder>...          uploads the files (a folder's files, all levels) into the workspace's file share, each under a new GUID
  http-download <targetFolder> <guid>[=<name>]...      downloads the file share's files of those GUIDs into the folder (as <name>, else the GUID)
  http-check                                           connection check
--legacy talks to the legacy WebAPI (FileIO.asmx, the download handler) instead of the REST services";

		/// <summary>
		/// Runs the command; a failure of the job or the check (e.g. credentials the server refuses) is printed.
		/// </summary>
		public static int Run(string[] args)
		{
			legacy = args.Length > 1 && args[1] == "--legacy";
			args = args.Where((x, i) => i != 1 || !legacy).ToArray();
			try
			{
				return args[0] == "http-check" ? Check(args) : Transfer(args);
			}
			catch (AggregateException e)
			{
				Console.WriteLine($"error: {e.InnerException.GetType().Name}: {e.InnerException.Message}");
				return 2;
			}
		}

		/// <summary>
		/// http-upload and http-download: a job of the HTTP client between this machine's folders and the
		/// workspace's default file share.
		/// </summary>
		private static int Transfer(string[] args)
		{
			bool upload = args[0] == "http-upload";
			if (args.Length < 7)
			{
				Console.WriteLine(Usage);
				return 1;
			}

			var configuration = new HttpClientConfiguration { MaxHttpRetryAttempts = 1, MaxJobRetryAttempts = 0, UseLegacyWebApi = legacy };
			if (upload)
			{
				configuration.HttpChunkSize = int.Parse(args[5]);
			}

			using (RelativityTransferHost host = Clients.Host(args, new ConsoleLog(false, true, true)))
			{
				ITransferClient client = Clients.Find(host, configuration, WellKnownTransferClient.Http);
				if (client == null)
				{
					return 2;
				}

				var context = new TransferContext();
				context.TransferPathIssue += (s, e) => Console.WriteLine($"issue: {e.Issue.Path?.SourcePath}: {e.Issue.Message} ({e.Issue.Attributes})");
				Workspace workspace = client.GetWorkspaceAsync().Result;
				string target = upload ? workspace.DefaultFileShareUncPath : Path.GetFullPath(args[5]);
				ITransferRequest request = upload ? TransferRequest.ForUploadJob(target, context) : TransferRequest.ForDownloadJob(target, context);
				request.SubmitApmMetrics = false;
				using (ITransferJob job = client.CreateJobAsync(request).Result)
				{
					foreach (TransferPath path in upload ? UploadPaths(args.Skip(6), target) : DownloadPaths(args.Skip(6), target))
					{
						try
						{
							job.AddPath(path);
							Console.WriteLine(upload ? $"upload {path.SourcePath} as {path.TargetFileName}" : $"download {path.SourcePath} to {path.TargetFileName}");
						}
						catch (ArgumentException e)
						{
							Console.WriteLine($"refused {path.SourcePath}: {e.Message}");
						}
					}

					ITransferResult result = job.CompleteAsync().Result;
					Console.WriteLine($"status {result.Status}: {result.TotalTransferredFiles} files, {result.TotalTransferredBytes} bytes transferred, {result.TotalFilesNotFound} not found, {result.TotalFailedFiles} failed, {result.Issues.Count} issues");
					return result.Status == TransferStatus.Successful ? 0 : 2;
				}
			}
		}

		/// <summary>
		/// http-check: the client's connection check (upload, download and removal of a test file, the space
		/// report), printing the check's messages.
		/// </summary>
		private static int Check(string[] args)
		{
			if (args.Length < 5)
			{
				Console.WriteLine(Usage);
				return 1;
			}

			using (RelativityTransferHost host = Clients.Host(args, new ConsoleLog(false, false, true)))
			{
				ITransferClient client = Clients.Create(host, new HttpClientConfiguration { MaxHttpRetryAttempts = 1, UseLegacyWebApi = legacy });
				return Clients.ConnectionCheck(client) ? 0 : 2;
			}
		}

		private static IEnumerable<TransferPath> UploadPaths(IEnumerable<string> names, string target)
		{
			foreach (string name in names.Select(Path.GetFullPath))
			{
				IEnumerable<string> files = Directory.Exists(name) ? Directory.EnumerateFiles(name, "*", SearchOption.AllDirectories).OrderBy(x => x) : new[] { name };
				foreach (string file in files)
				{
					yield return new TransferPath(file) { TargetPath = target, TargetFileName = Guid.NewGuid().ToString() };
				}
			}
		}

		private static IEnumerable<TransferPath> DownloadPaths(IEnumerable<string> names, string target)
		{
			foreach (string name in names)
			{
				string[] pair = name.Split(new[] { '=' }, 2);
				var path = new TransferPath(pair[0]) { TargetPath = target, TargetFileName = pair.Length > 1 ? pair[1] : pair[0] };
				path.AddData(HttpTransferPathData.HttpTransferPathDataKey, new HttpTransferPathData { ArtifactId = -1, RemoteGuid = pair[0], ExportType = ExportType.NativeFile });
				yield return path;
			}
		}
	}
}
