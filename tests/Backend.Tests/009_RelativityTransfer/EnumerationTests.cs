/*
 * Tests enumeration of local folder trees into serialized path batches. The pieces covered are the
 * EnumerationBuilder orchestrator, BatchAggregator's file and byte limits, R1PathSizeFilter,
 * LocalPathEnumerator with its path length validator, and SerializedBatchWriter. Enumerate routes
 * batches, issues and statistics through synchronous handlers into instance fields, so each test
 * reads those fields once the call returns. Tests that change GlobalSettings reset them in a
 * finally.
 */
namespace Backend.Tests.RelativityTransfer
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Threading;
	using Relativity.DataTransfer.Nodes;
	using Relativity.Transfer;
	using Relativity.Transfer.Dto;
	using Relativity.Transfer.Enumeration;
	using Relativity.Transfer.Enumeration.Batches;
	using Relativity.Transfer.Enumeration.Filters;
	using Xunit;


	/// <summary>
	/// Job X2: local folder trees enumerated into batches of paths (the native enumeration runs on the kernel32
	/// stand-in of stubs/Kernel32). Some tests change GlobalSettings and restore it: the class runs apart from
	/// all other tests, which read those settings.
	/// </summary>
	[Collection(RunApartCollection.Name)]
	public sealed class EnumerationTests : IDisposable
	{
		private readonly string root = Path.Combine(Path.GetTempPath(), "enumeration-" + Guid.NewGuid().ToString("N"));
		private readonly ListLog log = new ListLog();
		/// <summary>
		/// Enumerate and the aggregator test add to this list. Enumerate returns the list itself,
		/// so batches accumulate if a test enumerates twice.
		/// </summary>
		private readonly List<SerializedBatch> batches = new List<SerializedBatch>();
		private readonly List<EnumerationIssue> issues = new List<EnumerationIssue>();
		/// <summary>
		/// This holds only the last statistic reported, because each report overwrites it.
		/// </summary>
		private EnumerationStatistic statistic;

		public void Dispose()
		{
			Directory.Delete(this.root, true);
		}

		[Fact]
		public void FolderTreeIsEnumeratedIntoBatchFilesOfItsFilesAndEmptyDirectories()
		{
			// This builds six 40-character segments below src/a, joined with "/".
			string deep = Path.Combine(this.root, "src", "a", string.Join("/", Enumerable.Repeat(new string('d', 40), 6)));
			this.Write("src/one.txt", 6);
			this.Write("src/a/two.bin", 3000);
			this.Write(Path.Combine(deep, "three.txt"), 2);
			Directory.CreateDirectory(Path.Combine(this.root, "src", "empty"));

			// A limit of 2 with unlimited bytes splits the three files and one empty directory
			// into two batches of two.
			List<SerializedPathsBatchDto> files = this.Enumerate("src", "/target", 2, long.MaxValue)
				.Select(b => JsonFileSerializer.Deserialize<SerializedPathsBatchDto>(b.File)).ToList();

			// Empty directories count toward the per-batch limit alongside files.
			Assert.Equal(new[] { 2L, 2L }, files.Select(f => f.TotalFileCount + f.TotalDirectoryCount));
			var targets = files.SelectMany(f => f.Paths).ToDictionary(p => p.SourcePath, p => p.TargetPath);
			// The target keeps the source folder's name: root/src maps to /target/src.
			Assert.Equal("/target/src", targets[Path.Combine(this.root, "src", "one.txt")]);
			Assert.Equal("/target/src/a", targets[Path.Combine(this.root, "src", "a", "two.bin")]);
			Assert.Equal("/target" + deep.Substring(this.root.Length), targets[Path.Combine(deep, "three.txt")]);
			TransferPathDto empty = files.SelectMany(f => f.Paths).Single(p => p.SourcePath == Path.Combine(this.root, "src", "empty"));
			Assert.Equal(TransferPathAttributes.Directory | TransferPathAttributes.Empty, empty.PathAttributes);
			// Order numbers run 0 to 3 across both batches, not per batch.
			Assert.Equal(new[] { 0, 1, 2, 3 }, files.SelectMany(f => f.Paths).Select(p => p.Order).OrderBy(o => o));
			// 6 + 3000 + 2 = 3008 bytes.
			Assert.Equal(3008, files.Sum(f => f.TotalByteCount));
			Assert.Equal((3L, 3008L, 1L), (this.statistic.TotalFiles, this.statistic.TotalBytes, this.statistic.TotalEmptyDirectories));
			Assert.Empty(this.issues);
		}

		[Fact]
		public void BatchIsClosedWhenTheNextFileWouldPassItsFileOrByteLimit()
		{
			INode source = NodeFor(Directory.CreateDirectory(this.root).FullName);
			// The limits are 3 files and 100 bytes per batch.
			var aggregator = new BatchAggregator(
				new BatchingParameters(source, NodeFor("/target"), (IDirectory)source, TransferDirection.Upload),
				new SynchronousHandler<SerializedBatch>(this.batches.Add), this.log, new JsonFileSerializer(), 3, 100);

			// Tracing the sizes: 60 + 30 = 90, and adding 20 would pass 100, so that batch closes
			// at (2, 90). 20, 10 and 10 make three files, so the next 10 closes that batch at (3,
			// 40). The last 10 stays open until CreateBatch.
			foreach (long size in new long[] { 60, 30, 20, 10, 10, 10 })
			{
				aggregator.AddToBatch(new FileNode("f" + size, source, DateTime.Now, size));
			}

			// CreateBatch flushes the open remainder, which here is one file of 10 bytes.
			aggregator.CreateBatch();
			Assert.Equal(new[] { (2L, 90L), (3L, 40L), (1L, 10L) }, this.batches.Select(b => (b.TotalFileCount, b.TotalByteCount)));
		}

		[Fact]
		public void PathsTooLongForTheTargetAreLeftOutAndReportedByTheFilter()
		{
			this.Write("src/abcdefghij.txt", 1);
			// Each é takes two bytes, so this name is 7 × 2 + 4 = 18 bytes.
			this.Write("src/ééééééé.txt", 1);
			// The target is 496 characters: "/" followed by 495 t's.
			string target = "/" + new string('t', 495);

			List<TransferPathDto> paths = this.Enumerate("src", target, 10, long.MaxValue)
				.SelectMany(b => JsonFileSerializer.Deserialize<SerializedPathsBatchDto>(b.File).Paths).ToList();

			// 496 bytes of target, "src", a separator and 14 bytes of name fit the 515-byte limit; 18 bytes of name do not.
			Assert.Equal("abcdefghij.txt", Assert.Single(paths).TargetFileName);
			Assert.EndsWith("ééééééé.txt", Assert.Single(this.issues).Path);
			var filter = new R1PathSizeFilter(new[] { NodeFor(Path.Combine(this.root, "src")) }, (IDirectory)NodeFor(target));
			// The filter throws for a node whose parent lies outside its source roots.
			Assert.Throws<ArgumentException>(() => filter.IsMet(new FileNode("x", NodeFor("/elsewhere"), DateTime.Now, 1)));
		}

		[Fact]
		public void LegacyEnumeratorSkipsTooLongPathsOnlyWhenSetToAndFailsOtherwise()
		{
			this.Write("src/short.txt", 4);
			// This path is five 60-character segments deep, long enough for PathLengthValidator to
			// flag it.
			this.Write("src/" + string.Join("/", Enumerable.Repeat(new string('l', 60), 5)) + "/long.txt", 4);
			var context = new PathEnumeratorContext(Path.Combine(this.root, "src"), "/target") { Option = PathEnumeratorOption.AllDirectories };
			var fileSystem = new FileSystemService();
			var validation = new PathValidationProvider();
			validation.Register(new PathLengthValidator(new ClientLimits(), fileSystem, this.log));
			var enumerator = new LocalPathEnumerator(fileSystem, validation, this.log);
			string batchDirectory = Directory.CreateDirectory(Path.Combine(this.root, "batches")).FullName;

			try
			{
				// With skipping on, the long file goes to ErrorPaths and short.txt alone fills the
				// one batch.
				GlobalSettings.Instance.SkipTooLongPaths = true;
				SerializedPathsResult result = enumerator.SerializeAsync(batchDirectory, context).Result;

				Assert.EndsWith("long.txt", Assert.Single(result.ErrorPaths).Path);
				var batch = JsonFileSerializer.Deserialize<SerializedPathsBatchDto>(Assert.Single(result.Batches).File);
				Assert.Equal("/target/src", Assert.Single(batch.Paths).TargetPath);

				GlobalSettings.Instance.SkipTooLongPaths = false;
				// With skipping off, the task faults, and its AggregateException wraps a single
				// PathTooLongException.
				var error = Assert.Throws<AggregateException>(() => enumerator.SerializeAsync(batchDirectory, context).Wait());
				Assert.IsType<PathTooLongException>(error.Flatten().InnerExceptions.Single());
			}
			finally
			{
				// The reset runs even when an assertion fails, so later tests in the collection
				// see false.
				GlobalSettings.Instance.SkipTooLongPaths = false;
			}
		}

		[Fact]
		public void MissingRootFailsTheEnumeration()
		{
			Directory.CreateDirectory(this.root);

			// The builder's path reports a root that does not exist as PathDoesNotExistException.
			// The bare enumerator throws ArgumentException instead.
			Assert.Throws<PathDoesNotExistException>(() => this.Enumerate("missing", "/target", 10, long.MaxValue));
			var enumerator = new LocalPathEnumerator(new FileSystemService(), new PathValidationProvider(), this.log);
			var context = new PathEnumeratorContext(Path.Combine(this.root, "missing"), "/target");
			Assert.Throws<ArgumentException>(() => enumerator.SerializeAsync(this.root, context).GetAwaiter().GetResult());
		}

		[Fact]
		public void OrchestratorRunsAgainAfterAFailedRun()
		{
			Directory.CreateDirectory(this.root);
			var orchestrator = new EnumerationBuilder()
				.WithSourcePaths(Path.Combine(this.root, "later"))
				.WithTargetPath("/target")
				.WithBatchFolder(Directory.CreateDirectory(Path.Combine(this.root, "batches")).FullName)
				.WithLog(this.log)
				.Build();
			// The first run fails because "later" does not exist yet. The same orchestrator then
			// succeeds once the folder is written.
			Assert.Throws<PathDoesNotExistException>(() => orchestrator.ExecuteEnumerate(CancellationToken.None));

			this.Write("later/one.txt", 1);
			Assert.Equal("one.txt", Assert.Single(orchestrator.LazyEnumerate(CancellationToken.None)).Name);
		}

		[Fact]
		public void SerializedBatchesReadBackAsTheRecordsWrittenSplitByTheFileLimit()
		{
			// There are five records with ids 1 to 5 and sizes 10 to 50 bytes.
			var records = Enumerable.Range(1, 5).Select(i => new TransferPathRecord { SourcePath = $"/s/{i}.txt", SourcePathId = i, TargetPath = "/t", TargetFileName = $"{i}.bin", TotalBytes = i * 10 }).ToList();
			// The current limit is saved so the finally can put it back.
			int maxFiles = GlobalSettings.Instance.MaxFilesPerBatch;
			SerializedPathsResult result;
			try
			{
				GlobalSettings.Instance.MaxFilesPerBatch = 2;
				result = new SerializedBatchWriter(new RecordReader(records), this.log).WriteAsync(Directory.CreateDirectory(this.root).FullName, true, CancellationToken.None).Result;
			}
			finally
			{
				GlobalSettings.Instance.MaxFilesPerBatch = maxFiles;
			}

			List<SerializedPathsBatchDto> files = result.Batches.OrderBy(b => b.BatchNumber).Select(b => JsonFileSerializer.Deserialize<SerializedPathsBatchDto>(b.File)).ToList();
			// Five records at two per batch gives batch sizes 2, 2 and 1.
			Assert.Equal(new[] { 2, 2, 1 }, files.Select(f => f.Paths.Count));
			Assert.Equal(
				records.Select(r => (r.SourcePath, r.SourcePathId, r.TargetPath, r.TargetFileName, r.TotalBytes)),
				files.SelectMany(f => f.Paths).Select(p => (p.SourcePath, p.SourcePathId, p.TargetPath, p.TargetFileName, p.Bytes)));
			// The first batch holds ids 1 and 2, with 10 + 20 = 30 bytes.
			Assert.Equal((1L, 2L, 30L), (files[0].MinSourcePathId, files[0].MaxSourcePathId, files[0].TotalByteCount));
		}

		/// <summary>Runs the orchestrator the builder makes over a folder under the test root: filtered, counted and batched.</summary>
		private List<SerializedBatch> Enumerate(string folder, string target, int maxFiles, long maxBytes)
		{
			// The handlers are synchronous, so the fields are filled by the time ExecuteEnumerate
			// returns.
			new EnumerationBuilder()
				.WithSourcePaths(Path.Combine(this.root, folder))
				.WithTargetPath(target)
				.WithBatchFolder(Directory.CreateDirectory(Path.Combine(this.root, "batches")).FullName)
				.WithBatchLimits(maxFiles, maxBytes)
				.WithIssueHandler(new SynchronousHandler<EnumerationIssue>(this.issues.Add))
				.WithStatisticsHandler(new SynchronousHandler<EnumerationStatistic>(s => this.statistic = s))
				.WithBatchHandler(new SynchronousHandler<SerializedBatch>(this.batches.Add))
				.WithLog(this.log)
				.Build()
				.ExecuteEnumerate(CancellationToken.None);
			return this.batches;
		}

		private static INode NodeFor(string path) => EnumerationBuilder.NodeFor(path);

		/// <summary>
		/// Parent folders are created first, and the file is filled with zero bytes of the given
		/// length.
		/// </summary>
		private void Write(string relativePath, int bytes)
		{
			string path = Path.Combine(this.root, relativePath);
			Directory.CreateDirectory(Path.GetDirectoryName(path));
			File.WriteAllBytes(path, new byte[bytes]);
		}

		/// <summary>
		/// Adapts a sequence to the reader protocol: Read advances the enumerator, and GetRecord
		/// returns the current record. The caller must call Read first.
		/// </summary>
		private sealed class RecordReader : ITransferPathReader
		{
			private readonly IEnumerator<TransferPathRecord> records;

			public RecordReader(IEnumerable<TransferPathRecord> records) => this.records = records.GetEnumerator();

			public TransferPathRecord GetRecord() => this.records.Current;

			public bool Read() => this.records.MoveNext();

			public void Dispose() => this.records.Dispose();
		}
	}

	/// <summary>The tests that change process-wide state (GlobalSettings, the console's writer, the memory sink's list): run apart from all others.</summary>
	[CollectionDefinition(Name, DisableParallelization = true)]
	public sealed class RunApartCollection
	{
		/// <summary>
		/// The name is referenced by the [Collection] attributes. DisableParallelization keeps
		/// these classes from running alongside any other test.
		/// </summary>
		public const string Name = "Run apart";
	}
}
