/*
 * Collects enumerated transfer paths with running counts and, when a batch directory is set,
 * writes them out as numbered batch files whenever a count or byte limit is reached. Add checks
 * the limits before storing each path, so a full batch is saved and emptied before the new path
 * starts the next one. Save writes the file, records the batch, zeroes the per-batch counters and
 * raises the context's Serialized event, while the overall totals keep growing for progress
 * reporting. One lock guards all of this, and Save can take it again when called from Add because
 * C# locks are reentrant on the same thread.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.Transfer.Dto;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	internal class PathSearchStorage : IPathSearchStorage
	{
		/// <summary>
		/// Static, so every instance shares it and adds or saves on separate storages wait on one
		/// another.
		/// </summary>
		private static readonly object SyncRoot = new object();

		private const string FileNameTemplate = "transfer-batch-{0}.json";

		private readonly ConcurrentBag<TransferPath> paths = new ConcurrentBag<TransferPath>();

		private readonly ConcurrentBag<SerializedBatch> serializedBatches = new ConcurrentBag<SerializedBatch>();

		private readonly CancellationToken cancellationToken;

		private readonly ITransferLog transferLog;

		private readonly PathEnumeratorContext context;

		private readonly long maxBytesPerBatch;

		private readonly long maxFilesPerBatch;

		/// <summary>
		/// Batched counters cover only the paths since the last save and are zeroed by Save; the
		/// plain totals are never reset.
		/// </summary>
		private long totalBatchedBytes;

		private int totalBatchedDirectories;

		private long totalBatchedFiles;

		private long totalBytes;

		private long totalFiles;

		private int totalDirectories;

		private string batchDirectory;

		/// <summary>
		/// Kept in step with BatchDirectory by its setter; while false, Add never saves and all
		/// paths stay in one bag.
		/// </summary>
		private bool batchEnabled;

		private DateTime startTime;

		private readonly IFileSerializer serializer;

		public PathSearchStorage(PathEnumeratorContext context, IFileSerializer serializer, ITransferLog log)
			: this(context, serializer, log, CancellationToken.None)
		{
		}

		public ConcurrentBag<ErrorPath> PathErrors { get; } = new ConcurrentBag<ErrorPath>();

		public PathSearchStorage(PathEnumeratorContext context, IFileSerializer serializer, ITransferLog log, CancellationToken token)
		{
			if (context == null)
			{
				throw new ArgumentNullException(nameof(context));
			}

			if (serializer == null)
			{
				throw new ArgumentNullException(nameof(serializer));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.context = context;
			this.serializer = serializer;
			transferLog = log;
			cancellationToken = token;
			BatchDirectory = null;
			LocalPaths = true;
			totalBatchedBytes = 0;
			totalBatchedDirectories = 0;
			totalBatchedFiles = 0;
			totalBytes = 0;
			totalDirectories = 0;
			totalFiles = 0;
			// Read once here, so later changes to the global settings do not affect an existing
			// instance.
			maxBytesPerBatch = GlobalSettings.Instance.MaxBytesPerBatch;
			maxFilesPerBatch = GlobalSettings.Instance.MaxFilesPerBatch;
		}

		/// <summary>
		/// Gets or sets the batch directory.
		/// </summary>
		/// <value>The batch directory.</value>
		public string BatchDirectory
		{
			get
			{
				lock (SyncRoot)
				{
					return batchDirectory;
				}
			}

			set
			{
				lock (SyncRoot)
				{
					batchDirectory = value;
					batchEnabled = !string.IsNullOrEmpty(value);
				}
			}
		}

		public bool LocalPaths { get; set; }

		/// <summary>
		/// Gets the list of paths and their attributes that have been searched.
		/// </summary>
		/// <value>The paths.</value>
		public ConcurrentBag<TransferPath> Paths => paths;

		public ConcurrentBag<SerializedBatch> SerializedPaths => serializedBatches;

		/// <summary>
		/// Not set by the constructor, so it holds the default DateTime until assigned; progress
		/// rates divide the file count by the seconds since this value.
		/// </summary>
		public DateTime StartTime
		{
			get
			{
				lock (SyncRoot)
				{
					return startTime;
				}
			}
			set
			{
				lock (SyncRoot)
				{
					startTime = value;
				}
			}
		}

		/// <summary>
		/// Gets the total byte size of batched paths.
		/// </summary>
		/// <value>The total batched bytes.</value>
		public long TotalBatchedBytes => Interlocked.CompareExchange(ref totalBatchedBytes, 0, 0);

		/// <summary>
		/// Gets the total count of unprocessed, batched directories.
		/// </summary>
		/// <value>The unprocessed directory count.</value>
		public int TotalBatchedDirectories => Interlocked.CompareExchange(ref totalBatchedDirectories, 0, 0);

		/// <summary>
		/// Gets the count of unprocessed, batched files.
		/// </summary>
		/// <value>The unprocessed file count.</value>
		public long TotalBatchedFiles => Interlocked.CompareExchange(ref totalBatchedFiles, 0, 0);

		/// <summary>
		/// Gets the total byte size of all file on searched directories.
		/// </summary>
		/// <value>The total bytes.</value>
		public long TotalBytes => Interlocked.CompareExchange(ref totalBytes, 0, 0);

		/// <summary>
		/// Gets the total count of directories that have been searched.
		/// </summary>
		/// <value>The number of total directories.</value>
		/// <remarks>This value is valid after a successful search execution.</remarks>
		public int TotalDirectories => Interlocked.CompareExchange(ref totalDirectories, 0, 0);

		/// <summary>
		/// Gets the total count of file that have been searched.
		/// </summary>
		/// <value>The number of total files.</value>
		/// <remarks>This value is valid after a successful search execution.</remarks>
		public long TotalFiles => Interlocked.CompareExchange(ref totalFiles, 0, 0);

		/// <summary>
		/// For example, batch 3 gives transfer-batch-3.json.
		/// </summary>
		public static string GetBatchFileName(int batchNumber)
		{
			return string.Format(CultureInfo.InvariantCulture, FileNameTemplate, batchNumber);
		}

		public void Add(TransferPath path)
		{
			if (path == null)
			{
				throw new ArgumentNullException(nameof(path));
			}

			if (string.IsNullOrEmpty(path.SourcePath))
			{
				throw new ArgumentException(CoreStrings.SourcePathArgumentExceptionMessage, nameof(path));
			}

			lock (SyncRoot)
			{
				// Serialize before updating batch state totals
				const bool completed = false;
				// Limits are checked against the counts before this path, so with a limit of 2
				// paths the third Add saves the first two and then lands alone in the emptied bag.
				if (ShouldDumpPathsToFile())
				{
					Save(completed);
				}

				// One more than the files counted so far; directories don't advance it, so after 3
				// files a directory and the next file both get 4. Convert.ToInt32 throws
				// OverflowException past int.MaxValue files.
				path.Order = Convert.ToInt32(TotalFiles) + 1;

				paths.Add(path);

				// A path flagged as both file and directory counts as a file; a path with neither
				// flag is stored but not counted.
				if (path.PathAttributes.HasFlag(TransferPathAttributes.File))
				{
					totalBatchedBytes += path.Bytes;
					totalBatchedFiles += 1;

					totalBytes += path.Bytes;
					totalFiles += 1;
				}
				else if (path.PathAttributes.HasFlag(TransferPathAttributes.Directory))
				{
					totalBatchedDirectories += 1;
					totalDirectories += 1;
				}
			}
		}

		/// <summary>
		/// Adds the specified transfer path to the path collection of the search context.
		/// </summary>
		/// <param name="path">The transfer path instance.</param>
		/// <param name="validationResult">The path validation result.</param>
		/// <exception cref="System.ArgumentNullException">
		/// When the <paramref name="path" /> parameter is null.
		/// </exception>
		public void Add(TransferPath path, PathValidationResult validationResult)
		{
			// Any other status stores an error entry instead, so that path never reaches a batch
			// file.
			if (validationResult.Status == PathValidationStatus.Ok)
			{
				Add(path);
				return;
			}

			PathErrors.Add(validationResult.CreatesErrorPath());
		}

		/// <summary>
		/// Counts a directory without storing a path for it.
		/// </summary>
		public void IncrementDirectoryCount()
		{
			lock (SyncRoot)
			{
				totalBatchedDirectories += 1;
				totalDirectories += 1;
			}
		}

		public void Save(bool completed)
		{
			lock (SyncRoot)
			{
				int existingBatchCount = serializedBatches.Count;
				// An empty batch is skipped only once some batch exists, so the first Save always
				// writes batch 1, even with no paths.
				if (TotalBatchedFiles == 0 && TotalBatchedDirectories == 0 && existingBatchCount > 0)
				{
					return;
				}

				// Sorted by Order because the bag keeps no order.
				var nextBatchPaths = paths.ToList().OrderBy(x => x.Order).Select(TransferPathDto.ConvertToDto).ToList();
				int nextBatchCount = existingBatchCount + 1;

				string batchFileName = GetBatchFileName(nextBatchCount);
				// Path.Combine throws on a null BatchDirectory, so batching must be enabled before
				// Save runs.
				string batchFile = Path.Combine(BatchDirectory, batchFileName);

				// Null source path ids count as 0, and both bounds are 0 for an empty batch.
				// TotalBatchCount is the count at this moment; earlier files get the final count
				// only through SynchBatchTotals.
				var serializedBatch = new SerializedPathsBatchDto
								  {
									  BatchNumber = nextBatchCount,
									  LocalPaths = LocalPaths,
									  MinSourcePathId = nextBatchPaths.Count > 0 ? nextBatchPaths.Min(x => x.SourcePathId.GetValueOrDefault()) : 0,
									  MaxSourcePathId = nextBatchPaths.Count > 0 ? nextBatchPaths.Max(x => x.SourcePathId.GetValueOrDefault()) : 0,
									  TotalBatchCount = nextBatchCount,
									  TotalByteCount = TotalBatchedBytes,
									  TotalDirectoryCount = TotalBatchedDirectories,
									  TotalFileCount = TotalBatchedFiles
								  };
				serializedBatch.Paths.AddRange(nextBatchPaths);

				var publishBatch = new SerializedBatch
									   {
										   BatchNumber = serializedBatch.BatchNumber,
										   File = batchFile,
										   LocalPaths = serializedBatch.LocalPaths,
										   MinSourcePathId = serializedBatch.MinSourcePathId,
										   MaxSourcePathId = serializedBatch.MaxSourcePathId,
										   TotalBatchCount = nextBatchCount,
										   TotalByteCount = serializedBatch.TotalByteCount,
										   TotalDirectoryCount = serializedBatch.TotalDirectoryCount,
										   TotalFileCount = serializedBatch.TotalFileCount
									   };
				// Recorded before writing, so SerializedPaths.Count yields the next batch number
				// and SynchBatchTotals also rewrites this new file.
				serializedBatches.Add(publishBatch);
				serializer.Serialize(serializedBatch, batchFile);
				transferLog.LogInformation("Serialized the '{BatchFile}' batch file. Batch number: {BatchNumber}, Total batch count: {TotalBatchCount}, Total file count: {TotalFileCount:n0}, Total byte count: {TotalByteCount:n0}, Total directory count: {TotalDirectoryCount:n0}, Min source path id: {MinSourcePathId}, Max source path id: {MaxSourcePathId}",
					batchFileName,
					serializedBatch.BatchNumber,
					serializedBatch.TotalBatchCount,
					serializedBatch.TotalFileCount,
					serializedBatch.TotalByteCount,
					serializedBatch.TotalDirectoryCount,
					serializedBatch.MinSourcePathId,
					serializedBatch.MaxSourcePathId);

				// Earlier files are rewritten with the new count when the search completes, or
				// after every save if the context asks for it.
				if (completed || context.SyncBatchTotals)
				{
					SynchBatchTotals(nextBatchCount);
				}

				SerializedBatch serializedResult = publishBatch.DeepCopy();

				// Emptying the bag and zeroing the batched counters starts the next batch.
				while (!paths.IsEmpty)
				{
					paths.TryTake(out TransferPath _);
				}

				Interlocked.Exchange(ref totalBatchedBytes, 0);
				Interlocked.Exchange(ref totalBatchedDirectories, 0);
				Interlocked.Exchange(ref totalBatchedFiles, 0);

				// Handlers run while the static lock is held, blocking other adds and saves until
				// they return.
				context.PublishSerializedPaths(serializedResult);
			}
		}

		private void SynchBatchTotals(int nextBatchCount)
		{
			// With one batch there is no earlier file whose count could be stale.
			if (nextBatchCount == 1)
			{
				return;
			}

			Stopwatch timer = Stopwatch.StartNew();

			IRetryStrategy retryStrategy = RetryStrategies.CreateFixedTimeStrategy(3);

			// The thread-local seed and final delegate carry no data; each iteration only updates
			// one batch.
			Parallel.ForEach(
							serializedBatches,
							new ParallelOptions { CancellationToken = cancellationToken, MaxDegreeOfParallelism = Environment.ProcessorCount },
							() => 0,
							(existingBatch, loopState, localCount) =>
							{
								if (cancellationToken.IsCancellationRequested)
								{
									// Stop keeps new iterations from starting, but this one still
									// runs its update; the token in ParallelOptions also ends the
									// loop with OperationCanceledException.
									loopState.Stop();
								}

								existingBatch.TotalBatchCount = nextBatchCount;

								// Three retries with waits from the fixed-time strategy, logging
								// each failure; if the last fails, the exception escapes and
								// Parallel.ForEach rethrows it inside an AggregateException.
								Policy
									.Handle<Exception>()
									.WaitAndRetry(3, retryStrategy.Calculation, (exception, timespan) => transferLog.LogError(exception, "Failed to update and re-serialize the '{File}' batch file.", existingBatch.File))
									.Execute((ct) =>
												 {
													 SerializedPathsBatchDto batch = serializer.Deserialize<SerializedPathsBatchDto>(existingBatch.File);
													 batch.TotalBatchCount = nextBatchCount;
													 serializer.Serialize(batch, existingBatch.File);
												 }, cancellationToken);

								return 0;
							},
							i =>
							{
							});

			timer.Stop();
			transferLog.LogInformation("Successfully re-serialized all batch files. Elapsed: " + timer.Elapsed);
		}

		private bool ShouldDumpPathsToFile()
		{
			return batchEnabled && (IsMaxBytesPerBatchExceeded() || IsTotalPathsPerBatchExceeded());
		}

		private bool IsTotalPathsPerBatchExceeded()
		{
			// Files and directories share one limit, and reaching it exactly triggers a save, as
			// does reaching the byte limit.
			return totalBatchedFiles + totalBatchedDirectories >= maxFilesPerBatch;
		}

		private bool IsMaxBytesPerBatchExceeded()
		{
			return totalBatchedBytes >= maxBytesPerBatch;
		}
	}
}
