// Example of the transfer core's path enumeration: a local folder tree is enumerated into batches of paths
// (the enumeration orchestrator over the native node enumerators, with the path-size filter, statistics and the
// batch aggregator), then once more by the legacy enumerator; the batch files both write are printed.
namespace TransferExample
{
	using System;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using Relativity.Transfer;
	using Relativity.Transfer.Enumeration;
	using Relativity.Transfer.Enumeration.Interfaces;

	public static class EnumerateCommand
	{
		public static int Run(string[] args)
		{
			if (args.Length < 3)
			{
				Console.WriteLine("usage: Transfer.exe enumerate <folder> <batchFolder> [maxFilesPerBatch] [maxBytesPerBatch] [targetPath]");
				return 1;
			}

			// The batches are built under a source folder (BatchingParameters takes no file).
			if (File.Exists(args[1]))
			{
				Console.WriteLine($"{args[1]} is a file: enumerate takes a folder");
				return 1;
			}

			int maxFiles = args.Length > 3 ? int.Parse(args[3]) : GlobalSettings.Instance.MaxFilesPerBatch;
			long maxBytes = args.Length > 4 ? long.Parse(args[4]) : GlobalSettings.Instance.MaxBytesPerBatch;
			string target = args.Length > 5 ? args[5] : "/target";
			string batchFolder = Path.GetFullPath(args[2]);
			ITransferLog log = new NullTransferLog();

			// The orchestrator, built by the core: enumerated nodes pass the path-size filter, are counted, then batched into JSON files.
			string orchestratorBatches = Directory.CreateDirectory(Path.Combine(batchFolder, "orchestrator")).FullName;
			EnumerationStatistic statistic = null;
			IEnumerationOrchestrator orchestrator = new EnumerationBuilder()
				.WithSourcePaths(args[1])
				.WithTargetPath(target)
				.WithBatchFolder(orchestratorBatches)
				.WithBatchLimits(maxFiles, maxBytes)
				.WithIssueHandler(new SynchronousHandler<EnumerationIssue>(i => Console.WriteLine($"left out: {i.Path}: {i.Message}")))
				.WithStatisticsHandler(new SynchronousHandler<EnumerationStatistic>(s => statistic = s))
				.WithLog(log)
				.Build();
			try
			{
				orchestrator.ExecuteEnumerate(CancellationToken.None);
			}
			catch (EnumerationException e)
			{
				Console.WriteLine($"enumeration failed: {e.GetType().Name}: {e.Message}");
				return 2;
			}

			Console.WriteLine($"orchestrator: {statistic?.TotalFiles ?? 0} files, {statistic?.TotalBytes ?? 0} bytes, {statistic?.TotalEmptyDirectories ?? 0} empty directories");
			PrintBatches(orchestratorBatches);

			// The legacy enumerator, its batch limits taken from the global settings; paths over the client's
			// length limit are left out rather than failing the search.
			GlobalSettings.Instance.MaxFilesPerBatch = maxFiles;
			GlobalSettings.Instance.MaxBytesPerBatch = maxBytes;
			GlobalSettings.Instance.SkipTooLongPaths = true;
			string legacyBatches = Directory.CreateDirectory(Path.Combine(batchFolder, "legacy")).FullName;
			var fileSystem = new FileSystemService();
			var validation = new PathValidationProvider();
			validation.Register(new PathLengthValidator(new ClientLimits(), fileSystem, log));
			var context = new PathEnumeratorContext(args[1], target) { Option = PathEnumeratorOption.AllDirectories };
			context.Configuration.TransferEmptyDirectories = true;
			SerializedPathsResult result;
			try
			{
				result = new LocalPathEnumerator(fileSystem, validation, log).SerializeAsync(legacyBatches, context).GetAwaiter().GetResult();
			}
			catch (Exception e) when (e is ArgumentException || e is IOException)
			{
				Console.WriteLine($"legacy enumeration failed: {e.GetType().Name}: {e.Message}");
				return 2;
			}

			Console.WriteLine($"legacy: {result.TotalFileCount} files, {result.TotalByteCount} bytes, {result.Batches.Count} batches");
			foreach (ErrorPath error in result.ErrorPaths)
			{
				Console.WriteLine($"left out: {error.Path}: {error.Reason}");
			}

			PrintBatches(legacyBatches);
			return 0;
		}

		private static void PrintBatches(string folder)
		{
			foreach (string file in Directory.GetFiles(folder, "transfer-batch-*.json").OrderBy(f => f.Length).ThenBy(f => f, StringComparer.Ordinal))
			{
				Console.WriteLine($"== {Path.GetFileName(file)}");
				Console.WriteLine(File.ReadAllText(file));
			}
		}
	}
}
