/*
 * Turns one or more search paths (folders or single files) into upload transfer paths. Results
 * either go to an in-memory result or are handed to a batch serializer. Both public entry points
 * validate the context, call OnInitialize, map each path through GetLocalPath and validate the
 * set. Each path is then checked as a folder first and as a file second; anything else throws.
 * Folders are walked level by level by EnumerateTransferPaths using nested Parallel.ForEach loops,
 * with validated paths and path errors collected in a shared PathSearchStorage. Subclasses supply
 * all file-system access through the abstract On… hooks.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Globalization;
	using System.Linq;
	using System.Text;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Transfer.Resources;

	[Obsolete("This enumeration support will be removed in next release. In order to perform file enumeration use EnumerationBuilder and IEnumerationOrchestrator")]
	public abstract class PathEnumeratorBase : IPathEnumerator
	{
		#region Fields

		/// <summary>
		/// Used three ways: to validate the whole search-path list against the target up front, to
		/// validate every generated TransferPath, and it is also handed to the BatchSerializer.
		/// </summary>
		private readonly IPathValidationProvider pathValidationProvider;

		#endregion Fields

		#region Constructors

		internal PathEnumeratorBase(ITransferLog log, IPathValidationProvider pathValidationProvider, IFileSystemService fileSystemService)
		{
			if (log == null)
			{
				throw new ArgumentNullException("log");
			}

			if (pathValidationProvider == null)
			{
				throw new ArgumentNullException("pathValidationProvider");
			}

			if (fileSystemService == null)
			{
				throw new ArgumentNullException("fileSystemService");
			}

			this.Log = log;
			this.FileSystemService = fileSystemService;
			this.pathValidationProvider = pathValidationProvider;
		}

		#endregion Constructors

		#region Properties

		protected ITransferLog Log { get; }

		protected IFileSystemService FileSystemService { get; }

		#endregion Properties

		#region Methods

		public virtual Task<EnumeratedPathsResult> EnumerateAsync(PathEnumeratorContext context)
		{
			return this.EnumerateAsync(context, CancellationToken.None);
		}

		/// <summary>
		/// Collects every path into a PathSearchStorage and builds the result from its paths,
		/// errors and directory count. The elapsed time is measured from StartTime, which is set
		/// here before any path is touched. The first search path that is neither a folder nor a
		/// file throws, discarding everything gathered so far.
		/// </summary>
		public virtual async Task<EnumeratedPathsResult> EnumerateAsync(PathEnumeratorContext context, CancellationToken token)
		{
			if (context == null)
			{
				throw new ArgumentNullException("context");
			}

			if (context.SearchPaths.Count == 0)
			{
				throw new ArgumentException(CoreStrings.TransferPathSearchCountArgumentExceptionMessage, "context");
			}

			this.OnInitialize(context, token);

			PathSearchStorage pathSearchStorage = new PathSearchStorage(context, new JsonFileSerializer(), this.Log, token);
			pathSearchStorage.StartTime = DateTime.Now;

			List<string> searchPaths = context.SearchPaths.Select(this.GetLocalPath).ToList();
			this.pathValidationProvider.Validate(searchPaths, context.TargetPath);

			foreach (string x in searchPaths)
			{
				Stopwatch batchTimer = Stopwatch.StartNew();
				this.Log.LogInformation("Preparing to search the path...");
				// The folder check must come first; only if it fails is the path tried as a single
				// file.
				if (await this.OnCheckFolderExistsAsync(x, token).ConfigureAwait(false)) // directory
				{
					FolderItem folderItem = await this.OnGetFolderItemAsync(x, token).ConfigureAwait(false);
					string searchPathDirectoryName = folderItem.FullName;
					await this.EnumerateTransferPaths(searchPathDirectoryName, context, pathSearchStorage, token).ConfigureAwait(false);
				}
				else if (await this.OnCheckFileExistsAsync(x, token).ConfigureAwait(false)) // file
				{
					FileItem fileItem = await this.OnGetFileItemAsync(x, token).ConfigureAwait(false);
					// A lone file gets no search-folder segment and is not treated as parented, so
					// its target is just the context target path with its separators normalized.
					TransferPath transferPath = CreateTransferPath(fileItem.FullName, context, null, fileItem, false, this.Log);
					pathSearchStorage.Add(transferPath);
				}
				else
				{
					// The path itself goes only to the log, redacted at argument position 0, and
					// the exception text does not include it.
					this.Log.LogError(CoreStrings.TransferPathSearchArgumentDoesNotExistExceptionMessage, x, LogRedaction.OnPositions(0));
					throw new ArgumentException("The search path doesn't exist - check logs for more details");
				}

				batchTimer.Stop();
				this.Log.LogInformation("Successfully searched the path. Elapsed: {Elapsed}", batchTimer.Elapsed);
			}

			EnumeratedPathsResult enumerateResult = new EnumeratedPathsResult(context.SearchPaths, pathSearchStorage.Paths, pathSearchStorage.PathErrors, pathSearchStorage.TotalDirectories, true, DateTime.Now - pathSearchStorage.StartTime);
			this.Log.LogInformation("Search local path summary - Total files: {TotalFileCount:n0}, Total bytes: {TotalByteCount:n0}, Total error paths: {TotalErrorPaths}", enumerateResult.TotalFileCount, enumerateResult.TotalByteCount, enumerateResult.ErrorPaths.Count());

			// validate the total file count
			if (context.ValidateTotalFileCount)
			{
				// Re-counts the files by saving each file entry into a fresh TransferJobService
				// and comparing its TotalRequestFiles with the result's own count. Directory
				// entries are excluded by the File flag filter. Any mismatch throws
				// TransferException instead of returning.
				var transferJobService = new TransferJobService(new TransferRequest(), new ClientConfiguration(), this.Log, token);

				foreach (TransferPath x in enumerateResult.Paths.Where(x => x.PathAttributes.HasFlag(TransferPathAttributes.File)))
				{
					transferJobService.Save(x);
				}

				ITransferStatistics calculateStatistics = transferJobService.CalculateStatistics();
				if (calculateStatistics.TotalRequestFiles != enumerateResult.TotalFileCount)
				{
					throw new TransferException(string.Format(CultureInfo.CurrentCulture, CoreStrings.ValidateTotalFileCountExceptionMessage, enumerateResult.TotalFileCount, calculateStatistics.TotalRequestFiles));
				}
			}

			return enumerateResult;
		}

		public virtual Task<SerializedPathsResult> SerializeAsync(
			string batchDirectory,
			PathEnumeratorContext context)
		{
			return this.SerializeAsync(batchDirectory, context, CancellationToken.None);
		}

		/// <summary>
		/// Same walk as EnumerateAsync, but folder contents are added straight to
		/// batchSerializer.Storage while single files go through AddTransferPath. CreateBatchAsync
		/// runs only after all search paths are done, so one missing path aborts before any batch
		/// is produced.
		/// </summary>
		public async Task<SerializedPathsResult> SerializeAsync(string batchDirectory, PathEnumeratorContext context, CancellationToken token)
		{
			if (context == null)
			{
				throw new ArgumentNullException("context");
			}

			if (context.SearchPaths.Count == 0)
			{
				throw new ArgumentException(CoreStrings.TransferPathSearchCountArgumentExceptionMessage, "context");
			}

			// An empty string is rejected here too, even though the exception type names only
			// null.
			if (string.IsNullOrEmpty(batchDirectory))
			{
				throw new ArgumentNullException("batchDirectory");
			}

			// Both global batch limits are checked before OnInitialize or any enumeration, so a
			// zero or negative setting fails fast.
			if (GlobalSettings.Instance.MaxBytesPerBatch < 1)
			{
				throw new InvalidOperationException(CoreStrings.MaxBytesPerBatchExceptionMessage);
			}

			if (GlobalSettings.Instance.MaxFilesPerBatch < 1)
			{
				throw new InvalidOperationException(CoreStrings.MaxFilesPerBatchExceptionMessage);
			}

			this.OnInitialize(context, token);

			BatchSerializer batchSerializer = new BatchSerializer(batchDirectory, context, this.pathValidationProvider, this.Log);

			List<string> searchPaths = context.SearchPaths.Select(this.GetLocalPath).ToList();
			this.pathValidationProvider.Validate(searchPaths, context.TargetPath);

			foreach (string x in searchPaths)
			{
				Stopwatch batchTimer = Stopwatch.StartNew();
				this.Log.LogInformation("Preparing to batch the search path...");
				if (await this.OnCheckFolderExistsAsync(x, token).ConfigureAwait(false)) // directory
				{
					FolderItem folderItem = await this.OnGetFolderItemAsync(x, token).ConfigureAwait(false);
					string searchPathDirectoryName = folderItem.FullName;
					await this.EnumerateTransferPaths(searchPathDirectoryName, context, batchSerializer.Storage, token).ConfigureAwait(false);
				}
				else if (await this.OnCheckFileExistsAsync(x, token).ConfigureAwait(false)) // file
				{
					FileItem fileItem = await this.OnGetFileItemAsync(x, token).ConfigureAwait(false);
					TransferPath transferPath = CreateTransferPath(fileItem.FullName, context, null, fileItem, false, this.Log);
					batchSerializer.AddTransferPath(transferPath);
				}
				else
				{
					this.Log.LogError(CoreStrings.TransferPathSearchArgumentDoesNotExistExceptionMessage, x, LogRedaction.OnPositions(0));
					throw new ArgumentException("The search path doesn't exist - check logs for more details");
				}

				batchTimer.Stop();
				this.Log.LogInformation("Successfully batched the path. Elapsed: {Elapsed}", batchTimer.Elapsed);
			}

			SerializedPathsResult returnResult = await batchSerializer.CreateBatchAsync().ConfigureAwait(false);

			this.Log.LogInformation("Local serialization paths summary - Total files: {TotalFileCount:n0}, Total bytes: {TotalByteCount:n0}, Total error paths: {TotalErrorPaths}, Total batches: {TotalBatchCount}", returnResult.TotalFileCount, returnResult.TotalByteCount, returnResult.ErrorPaths.Count(), returnResult.Batches.Count);

			return returnResult;
		}

		protected abstract Task<bool> OnCheckFileExistsAsync(string path, CancellationToken token);

		protected abstract Task<bool> OnCheckFolderExistsAsync(string path, CancellationToken token);

		protected abstract Task<bool> OnCheckIsEmptyAsync(string path, CancellationToken token);

		/// <summary>
		/// Caps the context value at 8. For example, 16 gives 8 and 4 gives 4. Smaller values,
		/// including -1, pass through unchanged to ParallelOptions.
		/// </summary>
		protected virtual int GetMaxDegreeOfFileParallelism(PathEnumeratorContext context)
		{
			if (context == null)
			{
				throw new ArgumentNullException("context");
			}

			return Math.Min(context.MaxDegreeOfFileParallelism, 8);
		}

		/// <summary>
		/// Same rule as the file cap, but for the outer per-folder loop. This is re-read at the
		/// start of every directory level.
		/// </summary>
		protected virtual int GetMaxDegreeOfDirectoryParallelism(PathEnumeratorContext context)
		{
			if (context == null)
			{
				throw new ArgumentNullException("context");
			}

			return Math.Min(context.MaxDegreeOfDirectoryParallelism, 8);
		}

		protected abstract Task<IEnumerable<FileItem>> OnEnumerateFilesAsync(string path, PathEnumeratorContext context, CancellationToken token);

		protected abstract Task<IEnumerable<FolderItem>> OnEnumerateFoldersAsync(string path, PathEnumeratorContext context, CancellationToken token);

		protected abstract Task<FileItem> OnGetFileItemAsync(string path, CancellationToken token);

		protected abstract Task<FolderItem> OnGetFolderItemAsync(string path, CancellationToken token);

		/// <summary>
		/// Runs before the storage or serializer is created and before search paths are mapped or
		/// validated, in both entry points.
		/// </summary>
		protected virtual void OnInitialize(PathEnumeratorContext context, CancellationToken token)
		{
		}

		/// <summary>
		/// Applied to every search path before validation and the existence checks; the default
		/// returns the path unchanged.
		/// </summary>
		protected virtual string GetLocalPath(string path)
		{
			return path;
		}

		/// <summary>
		/// With an empty target path, nothing is appended and an empty builder comes back.
		/// Otherwise segments are joined with backslashes and every separator is then rewritten to
		/// the target's style. Example: "/dest" + "src" + "a\b" with a Unix target becomes
		/// "/dest\src\a\b", then "/dest/src/a/b".
		/// </summary>
		private static StringBuilder BuildTargetPath(string targetPath, string searchPathFolder, string subDirectory, bool isTargetPathUnix)
		{
			StringBuilder targetPathSb = new StringBuilder(targetPath);

			if (targetPathSb.Length > 0)
			{
				if (!string.IsNullOrEmpty(searchPathFolder))
				{
					targetPathSb.Append(@"\");
					targetPathSb.Append(searchPathFolder);
				}

				if (!string.IsNullOrEmpty(subDirectory))
				{
					targetPathSb.Append(@"\");
					targetPathSb.Append(subDirectory);
				}

				// make sure the project's expected directory separator is used in the transfer path
				if (isTargetPathUnix)
				{
					targetPathSb.Replace(@"\", "/");
				}
				else
				{
					targetPathSb.Replace("/", @"\");
				}
			}

			return targetPathSb;
		}

		/// <summary>
		/// Without PreserveFolders, every file lands flat in context.TargetPath. With it, the
		/// file's folder name has the search-path text removed and a leading slash trimmed to give
		/// the relative subfolder. Example: search "C:\data", folder "C:\data\x\y" gives "x\y"
		/// under target\searchFolder.
		/// </summary>
		private static TransferPath CreateTransferPath(
			string searchPath,
			PathEnumeratorContext context,
			string searchPathFolder,
			FileItem fileItem,
			bool isParentedDirectorySearch,
			ITransferLog logger)
		{
			// A file item with no full name is logged by its short name, redacted, and throws;
			// nothing is added to storage.
			if (string.IsNullOrEmpty(fileItem.FullName))
			{
				logger.LogError(CoreStrings.FileInfoInvalidExceptionMessage, fileItem.Name, LogRedaction.OnPositions(0));
				throw new ArgumentException("Invalid file info - check logs for more details.", "fileItem");
			}

			if (!context.PreserveFolders)
			{
				return new TransferPath(fileItem.FullName, TransferPathAttributes.File, context.TargetPath, TransferDirection.Upload, fileItem.Name, fileItem.Length);
			}

			string subDirectory = null;
			if (isParentedDirectorySearch)
			{
				subDirectory = string.IsNullOrEmpty(fileItem.FolderName) ? string.Empty : fileItem.FolderName.Replace(searchPath, string.Empty);
				subDirectory = PathHelper.TrimLeadingSlash(subDirectory);
			}

			string targetPath = BuildTargetPath(context.TargetPath, searchPathFolder, subDirectory, context.IsTargetPathUnix).ToString();
			return new TransferPath(fileItem.FullName, TransferPathAttributes.File, targetPath, TransferDirection.Upload, fileItem.Name, fileItem.Length);
		}

		/// <summary>
		/// Records an empty folder as a Directory|Empty entry. Its validation result is stored
		/// alongside it rather than being checked here.
		/// </summary>
		private void AddTransferPathForEmptyDirectory(string searchPath, PathEnumeratorContext context, PathSearchStorage storage, string searchPathFolder, FolderItem folderItem, bool isParentedDirectorySearch)
		{
			// add path in folder
			string folderTargetPath = GetTargetPath(searchPath, context, searchPathFolder, folderItem, isParentedDirectorySearch);

			TransferPath transferPath = new TransferPath(folderItem.FullName, TransferPathAttributes.Directory | TransferPathAttributes.Empty, folderTargetPath, TransferDirection.Upload);
			PathValidationResult pathValidationResult = this.pathValidationProvider.Validate(transferPath);
			storage.Add(transferPath, pathValidationResult);
		}

		/// <summary>
		/// Unlike files, the relative part comes from the folder's Parent, so the entry's target is
		/// the mirrored location of that parent. Without PreserveFolders it is the bare target
		/// path.
		/// </summary>
		private static string GetTargetPath(string searchPath, PathEnumeratorContext context, string searchPathFolder, FolderItem folderItem, bool isParentedDirectorySearch)
		{
			string dirTargetPath;
			if (!context.PreserveFolders)
			{
				dirTargetPath = context.TargetPath;
			}
			else
			{
				// create target path
				string subDirectory = null;
				if (isParentedDirectorySearch)
				{
					subDirectory = string.IsNullOrEmpty(folderItem.Parent) ? string.Empty : folderItem.Parent.Replace(searchPath, string.Empty);
					subDirectory = PathHelper.TrimLeadingSlash(subDirectory);
				}

				dirTargetPath = BuildTargetPath(context.TargetPath, searchPathFolder, subDirectory, context.IsTargetPathUnix).ToString();
			}

			return dirTargetPath;
		}

		/// <summary>
		/// Called from inside the parallel loop bodies. It logs a warning, records the path with
		/// the exception message, and publishes non-final progress.
		/// </summary>
		private void RegisterPathError(PathEnumeratorContext context, PathSearchStorage storage, string path, Exception exception)
		{
			this.Log.LogWarning(exception, "A path enumeration failure occurred.");
			storage.PathErrors.Add(new ErrorPath(path, exception.Message));
			context.PublishProgress(false, storage);
		}

		private async Task EnumerateTransferPaths(string searchPath, PathEnumeratorContext context, PathSearchStorage storage, CancellationToken token)
		{
			FolderItem searchPathFolderItem = await this.OnGetFolderItemAsync(searchPath, token).ConfigureAwait(false);
			// A search folder with no parent (such as a root) adds no folder-name segment to
			// target paths; otherwise its name becomes the first segment under the target.
			string searchPathFolder = string.IsNullOrEmpty(searchPathFolderItem.Parent) ? null : searchPathFolderItem.Name;

			ConcurrentStack<FolderItem> folderStack = new ConcurrentStack<FolderItem>(new[] { searchPathFolderItem });
			ConcurrentStack<FolderItem> subFolderStack = new ConcurrentStack<FolderItem>();

			// Add just the directory if it has no files or folders.
			if (context.Configuration.TransferEmptyDirectories && await this.OnCheckIsEmptyAsync(searchPath, token).ConfigureAwait(false))
			{
				TransferPath transferPath = new TransferPath(searchPathFolderItem.FullName, TransferPathAttributes.Directory | TransferPathAttributes.Empty, context.TargetPath, TransferDirection.Upload);
				PathValidationResult pathValidationResult = this.pathValidationProvider.Validate(transferPath);
				storage.Add(transferPath, pathValidationResult);

				if (pathValidationResult.IsOk)
				{
					context.PublishProgress(true, storage);
				}

				return;
			}
			else
			{
				// Breadth-first by level. Every folder in folderStack is processed in parallel,
				// its children are gathered in subFolderStack, and those become the next level.
				// The loop ends when a level yields no children or cancellation is requested.
				while (!token.IsCancellationRequested && folderStack.Count > 0)
				{
					int maxDegreeOfDirectoryParallelism = this.GetMaxDegreeOfDirectoryParallelism(context);

					int maxDegreeOfFileParallelism = this.GetMaxDegreeOfFileParallelism(context);

					// Reset the sub folder stack.
					subFolderStack.Clear();

					// ParallelOptions carries the token, so a cancelled token makes
					// Parallel.ForEach throw OperationCanceledException. The per-thread counters
					// are unused placeholders, always 0.
					Parallel.ForEach(folderStack, new ParallelOptions { CancellationToken = token, MaxDegreeOfParallelism = maxDegreeOfDirectoryParallelism }, () => 0, (nextFolderItem, loopState, localCount) =>
					{
						// Stop only prevents new iterations from starting; the current folder is
						// still processed to the end.
						if (token.IsCancellationRequested)
						{
							loopState.Stop();
						}

						string nextFullName = nextFolderItem.FullName;

						List<FolderItem> folderContents;
						try
						{
							// The async hook is blocked on synchronously inside the parallel body.
							folderContents = this.OnEnumerateFoldersAsync(nextFullName, context, token).ConfigureAwait(false).GetAwaiter().GetResult().ToList();
						}
						catch (Exception exception)
						{
							// Only non-fatal path exceptions are absorbed. The folder is then
							// recorded as an error and skipped entirely, including its files and
							// subfolders. Anything else propagates out of Parallel.ForEach wrapped
							// in an AggregateException.
							if (ExceptionHelper.IsFatalException(exception) || !ExceptionHelper.IsPathException(exception))
							{
								throw;
							}

							this.RegisterPathError(context, storage, nextFullName, exception);
							return 0;
						}

						List<FileItem> files;
						try
						{
							files = this.OnEnumerateFilesAsync(nextFullName, context, token).ConfigureAwait(false).GetAwaiter().GetResult().ToList();
						}
						catch (Exception exception)
						{
							if (ExceptionHelper.IsFatalException(exception) || !ExceptionHelper.IsPathException(exception))
							{
								throw;
							}

							this.RegisterPathError(context, storage, nextFullName, exception);
							return 0;
						}

						context.PublishProgress(false, storage);

						// False only for a folder without a parent, in which case files get no
						// relative subfolder segment.
						bool isParentedDirectorySearch = nextFolderItem.Parent != null;

						// Inner per-file loop, bounded by the file parallelism cap. Each file is
						// converted, validated and stored with its validation result.
						Parallel.ForEach(files, new ParallelOptions { CancellationToken = token, MaxDegreeOfParallelism = maxDegreeOfFileParallelism }, () => 0, (fileInfo, innerLoopState, innerLocalCount) =>
						{
							if (token.IsCancellationRequested)
							{
								innerLoopState.Stop();
							}

							TransferPath transferPath = CreateTransferPath(searchPath, context, searchPathFolder, fileInfo, isParentedDirectorySearch, this.Log);
							PathValidationResult pathValidationResult = this.pathValidationProvider.Validate(transferPath);
							storage.Add(transferPath, pathValidationResult);

							return 0;
						}, x => { });

						// Empty means the folder had no subfolders and no files at the time of
						// enumeration.
						bool isEmptyFolder = !folderContents.Any() && !files.Any();
						if (context.Configuration.TransferEmptyDirectories && isEmptyFolder)
						{
							this.AddTransferPathForEmptyDirectory(searchPath, context, storage, searchPathFolder, nextFolderItem, isParentedDirectorySearch);
						}

						// The directory count excludes the search folder itself and any empty
						// folder.
						if (!ReferenceEquals(nextFolderItem, searchPathFolderItem) && !isEmptyFolder)
						{
							storage.IncrementDirectoryCount();
						}

						// Unless AllDirectories is set, children are never pushed, so only the
						// search folder's own files are taken.
						if (context.Option != PathEnumeratorOption.AllDirectories)
						{
							return 0;
						}

						foreach (FolderItem folderItem in folderContents)
						{
							subFolderStack.Push(folderItem);
						}

						context.PublishProgress(false, storage);

						return 0;
					}, x => { });

					// refill the folder stack with the contents of the sub folder stack.
					folderStack.Clear();
					if (subFolderStack.Count > 0)
					{
						folderStack.PushRange(subFolderStack.ToArray());
					}
				}
			}

			// Final progress after the walk ends, whether by exhaustion or by cancellation
			// observed at the while check.
			context.PublishProgress(true, storage);
		}

		#endregion Methods
	}
}
