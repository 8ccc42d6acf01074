// The Azure Blob client (part 010) from the transfer host (part 017): uploads files and folders into a
// blob container (azurite here), lists the container, and downloads a blob folder back. The workspace (its default
// file share maps UNC target paths onto blob paths) comes from the server or its stand-in.
namespace TransferExample
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using Microsoft.Azure.Storage;
	using Microsoft.Azure.Storage.Blob;
	using Relativity.Transfer;

	public static class AzureCommands
	{
		private const string Usage = @"usage: Transfer.exe <command> <url> <user> <password> <workspaceId> <connectionString>|<containerSasUri> <container> ...
  az-upload <targetPath> <file or folder>...     uploads into the container under the target path (a blob folder, or a UNC path under the workspace's file share)
  az-download <targetFolder> <blobFolder>        downloads the blobs under the folder, keeping their subfolders
       Transfer.exe az-list <connectionString>|<containerSasUri> <container>   lists the container's blobs
       Transfer.exe az-create <connectionString> <container>                   creates the container (the client does not)";

		public static int Run(string[] args)
		{
			try
			{
				return Command(args);
			}
			catch (StorageException e)
			{
				// The example's own calls to the storage (creating, listing), e.g. a container that does not exist.
				Console.WriteLine($"storage: {e.Message}");
				return 2;
			}
		}

		private static int Command(string[] args)
		{
			if (args.Length < (args[0] == "az-list" || args[0] == "az-create" ? 3 : 9))
			{
				Console.WriteLine(Usage);
				return 1;
			}

			if (args[0] == "az-create")
			{
				Console.WriteLine(Container(args[1], args[2]).CreateIfNotExists() ? "created" : "exists");
				return 0;
			}

			if (args[0] == "az-list")
			{
				foreach (CloudBlockBlob blob in Container(args[1], args[2]).ListBlobs(null, true).OfType<CloudBlockBlob>())
				{
					Console.WriteLine($"{blob.Name} {blob.Properties.Length}");
				}

				return 0;
			}

			using (RelativityTransferHost host = Clients.Host(args, new ConsoleLog(true, true, true)))
			{
				var configuration = new ClientConfiguration { FileNotFoundErrorsRetry = false, MaxHttpRetryAttempts = 1, MaxJobRetryAttempts = 0 };
				configuration[args[5].StartsWith("http", StringComparison.OrdinalIgnoreCase) ? "azure-blob-sas-uri" : "azure-storage-account-connection-string"] = args[5];
				configuration["azure-blob-container-name"] = args[6];
				ITransferClient client = Clients.Find(host, configuration, WellKnownTransferClient.AzureBlob);
				if (client == null)
				{
					return 2;
				}

				var context = new TransferContext();
				context.TransferPathIssue += (s, e) => Console.WriteLine($"issue: {e.Issue.Path?.SourcePath}: {e.Issue.Message} ({e.Issue.Attributes})");
				bool upload = args[0] == "az-upload";
				ITransferRequest request = upload ? TransferRequest.ForUploadJob(args[7], context) : TransferRequest.ForDownloadJob(Path.GetFullPath(args[7]), context);
				request.SubmitApmMetrics = false;
				List<TransferPath> paths = upload ? UploadPaths(client, configuration, args[7], args.Skip(8)) : DownloadPaths(Container(args[5], args[6]), Path.GetFullPath(args[7]), args[8]);
				using (ITransferJob job = client.CreateJobAsync(request).Result)
				{
					try
					{
						job.AddPaths(paths);
						ITransferResult result = job.CompleteAsync().Result;
						Console.WriteLine($"status {result.Status}: {result.TotalTransferredFiles} files, {result.TotalTransferredBytes} bytes transferred, {result.TotalFilesNotFound} not found, {result.TotalFailedFiles} failed, {result.Issues.Count} issues");
						return result.Status == TransferStatus.Successful ? 0 : 2;
					}
					catch (TransferException e)
					{
						// Settings the job's command refuses stop the job before any file.
						Console.WriteLine($"job stopped{(e.Fatal ? " (fatal)" : string.Empty)}: {e.Message}");
						return 2;
					}
				}
			}
		}

		/// <summary>Each file, and each folder's files through the client's local enumerator (keeping their subfolders under the target).</summary>
		private static List<TransferPath> UploadPaths(ITransferClient client, ClientConfiguration configuration, string targetPath, IEnumerable<string> sources)
		{
			var paths = new List<TransferPath>();
			foreach (string source in sources.Select(Path.GetFullPath))
			{
#pragma warning disable 618
				var context = new PathEnumeratorContext(configuration, source, targetPath, PathEnumeratorOption.AllDirectories) { PreserveFolders = true };
				paths.AddRange(client.CreatePathEnumerator(true).EnumerateAsync(context).Result.Paths);
#pragma warning restore 618
			}

			return paths;
		}

		/// <summary>The blobs under the folder; the client downloads a blob path into the path's target folder.</summary>
		private static List<TransferPath> DownloadPaths(CloudBlobContainer container, string targetFolder, string blobFolder)
		{
			string prefix = blobFolder.Trim('/');
			return container.ListBlobs(prefix.Length == 0 ? null : prefix + "/", true).OfType<CloudBlockBlob>().Select(blob =>
			{
				string relative = Path.GetDirectoryName(blob.Name.Substring(prefix.Length).TrimStart('/')) ?? string.Empty;
				return new TransferPath("/" + blob.Name) { TargetPath = Path.Combine(targetFolder, relative) };
			}).ToList();
		}

		private static CloudBlobContainer Container(string storage, string container)
		{
			return storage.StartsWith("http", StringComparison.OrdinalIgnoreCase)
				? new CloudBlobContainer(new Uri(storage))
				: CloudStorageAccount.Parse(storage).CreateCloudBlobClient().GetContainerReference(container);
		}
	}
}
