using System;
using System.Collections.Generic;
using System.Linq;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents the file transfer path enumerator context and provides access to control properties, events, and methods
	/// to asynchronously scan directories and files.
	/// </summary>
	public sealed class PathEnumeratorContext
	{
		/// <summary>
		/// Indicates the progress rate in seconds that path enumerator progress events are published.
		/// </summary>
		public const double DefaultProgressRateSeconds = 0.25;

		/// <summary>
		/// Indicates whether the sync batch totals should be recalculated.
		/// </summary>
		public const bool DefaultSyncBatchTotals = false;

		/// <summary>
		/// Indicates whether the total file count should be validated against the total file count of the last batch file.
		/// </summary>
		public const bool DefaultValidateTotalFileCount = false;

		/// <summary>
		/// Indicates the maximum degree of parallelism for concurrent remote paging requests
		/// </summary>
		public const int MaxRemoteDegreeOfParallelism = 2;

		/// <summary>
		/// Indicates the maximum degree of parallelism for concurrent file searches
		/// </summary>
		public const int MaxLocalDegreeOfParallelism = 8;

		/// <summary>
		/// Synchronization object.
		/// </summary>
		private static readonly object SyncRoot = new object();

		private string targetPath;

		private DateTime? searchProgressTimestamp;

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext"/> class.
		/// </summary>
		public PathEnumeratorContext()
			: this(string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="searchPath">The search path.</param>
		public PathEnumeratorContext(string searchPath)
			: this(searchPath, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="searchPath">The search path.</param>
		/// <param name="targetPath">The target path.</param>
		public PathEnumeratorContext(string searchPath, string targetPath)
			: this(searchPath, targetPath, PathEnumeratorOption.TopDirectoryOnly)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="searchPath">The search path.</param>
		/// <param name="targetPath">The target path.</param>
		/// <param name="option">The <see cref="PathEnumeratorOption"/>.</param>
		public PathEnumeratorContext(string searchPath, string targetPath, PathEnumeratorOption option)
			: this(new ClientConfiguration(), new[] { searchPath }, targetPath, option)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="searchPaths">The search paths.</param>
		public PathEnumeratorContext(IEnumerable<string> searchPaths)
			: this(searchPaths, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="searchPaths">The search paths.</param>
		/// <param name="targetPath">The target path.</param>
		public PathEnumeratorContext(IEnumerable<string> searchPaths, string targetPath)
			: this(searchPaths, targetPath, PathEnumeratorOption.TopDirectoryOnly)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="searchPaths">The search paths.</param>
		/// <param name="targetPath">The target path.</param>
		/// <param name="option">The <see cref="PathEnumeratorOption"/>.</param>
		public PathEnumeratorContext(IEnumerable<string> searchPaths, string targetPath, PathEnumeratorOption option)
			: this(new ClientConfiguration(), searchPaths, targetPath, option)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration)
			: this(clientConfiguration, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		/// <param name="searchPath">The search path.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration, string searchPath)
			: this(clientConfiguration, searchPath, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		/// <param name="searchPath">The search path.</param>
		/// <param name="targetPath">The target path.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration, string searchPath, string targetPath)
			: this(clientConfiguration, searchPath, targetPath, PathEnumeratorOption.TopDirectoryOnly)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		/// <param name="searchPath">The search path.</param>
		/// <param name="targetPath">The target path.</param>
		/// <param name="option">The <see cref="PathEnumeratorOption"/>.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration, string searchPath, string targetPath, PathEnumeratorOption option)
			: this(clientConfiguration, new[] { searchPath }, targetPath, option)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		/// <param name="searchPaths">The search paths.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration, IEnumerable<string> searchPaths)
			: this(clientConfiguration, searchPaths, string.Empty)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		/// <param name="searchPaths">The search paths.</param>
		/// <param name="targetPath">The target path.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration, IEnumerable<string> searchPaths, string targetPath)
			: this(clientConfiguration, searchPaths, targetPath, PathEnumeratorOption.TopDirectoryOnly)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PathEnumeratorContext" /> class.
		/// </summary>
		/// <param name="clientConfiguration">The underlying transfer client configuration.</param>
		/// <param name="searchPaths">The search paths.</param>
		/// <param name="targetPath">The target path.</param>
		/// <param name="option">The <see cref="PathEnumeratorOption"/>.</param>
		public PathEnumeratorContext(ClientConfiguration clientConfiguration, IEnumerable<string> searchPaths, string targetPath, PathEnumeratorOption option)
		{
			// The configuration is required because every overload without one supplies a new
			// default instance, so null here only comes from a caller passing it explicitly.
			if (clientConfiguration == null)
			{
				throw new ArgumentNullException(nameof(clientConfiguration));
			}

			if (searchPaths == null)
			{
				throw new ArgumentNullException(nameof(searchPaths));
			}

			Configuration = clientConfiguration;
			FileNames = new List<string>();
			// Directory and file parallelism are capped at the processor count and at 8; on a
			// 4-core machine both become 4, on a 16-core machine both become 8.
			MaxDegreeOfDirectoryParallelism = Math.Min(Environment.ProcessorCount, MaxLocalDegreeOfParallelism);
			MaxDegreeOfFileParallelism = Math.Min(Environment.ProcessorCount, MaxLocalDegreeOfParallelism);
			// Remote paging is capped lower, at 2, so a single-core machine gets 1 and anything
			// larger gets 2.
			MaxDegreeOfRemotePagingParallelism = Math.Min(Environment.ProcessorCount, MaxRemoteDegreeOfParallelism);
			PreserveFolders = true;
			ProgressRateSeconds = DefaultProgressRateSeconds;
			Option = option;
			SearchPaths = new List<string>();
			// Null and empty entries are dropped, so the single-path overloads that wrap an empty
			// string yield an empty SearchPaths list rather than one blank entry.
			foreach (string searchPath in searchPaths.Where(x => !string.IsNullOrEmpty(x)))
			{
				SearchPaths.Add(searchPath);
			}

			SyncBatchTotals = DefaultSyncBatchTotals;
			// Assigned through the property so IsTargetPathUnix is computed from the initial value
			// as well.
			TargetPath = targetPath;
			ValidateTotalFileCount = DefaultValidateTotalFileCount;
		}

		/// <summary>
		/// Path error event arguments.
		/// </summary>
		public event EventHandler<EnumeratedPathErrorEventArgs> PathError;

		/// <summary>
		/// Provides a mechanism for publishing enumerated path progress when the <see cref="PathEnumeratorContext.ProgressRateSeconds "/> value has been met.
		/// </summary>
		public event EventHandler<EnumeratedPathsEventArgs> Progress;

		/// <summary>
		/// Serialized path event arguments.
		/// </summary>
		public event EventHandler<SerializedPathsEventArgs> Serialized;

		/// <summary>
		/// Gets the underlying transfer client configuration.
		/// </summary>
		public ClientConfiguration Configuration { get; }

		/// <summary>
		/// Gets a collection of file names.
		/// </summary>
		public IList<string> FileNames { get; }

		/// <summary>
		/// Gets or sets the maximum degree of directory parallelism.
		/// </summary>
		public int MaxDegreeOfDirectoryParallelism { get; set; }

		/// <summary>
		/// Gets or sets the maximum degree of file parallelism.
		/// </summary>
		public int MaxDegreeOfFileParallelism { get; set; }

		/// <summary>
		/// Gets or sets the maximum degree of remote paging parallelism.
		/// </summary>
		/// <remarks>
		/// Only affects remote searches with a remote file share.
		/// </remarks>
		public int MaxDegreeOfRemotePagingParallelism { get; set; }

		/// <summary>
		/// Gets or sets the path enumerator option.
		/// </summary>
		public PathEnumeratorOption Option { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether folders are preserved.
		/// </summary>
		public bool PreserveFolders { get; set; }

		/// <summary>
		/// Gets or sets the progress rate published by the path enumerator.
		/// </summary>
		public double ProgressRateSeconds { get; set; }

		/// <summary>
		/// Gets the list of search paths.
		/// </summary>
		public IList<string> SearchPaths { get; }

		/// <summary>
		/// Gets or sets a value indicating whether the total file and directory counts for each batch file are recalculated when
		/// the path enumerator is complete.
		/// </summary>
		public bool SyncBatchTotals { get; set; }

		/// <summary>
		/// Gets or sets the target path.
		/// </summary>
		public string TargetPath
		{
			get => targetPath; set
			{
				targetPath = value;
				// IsTargetPathUnix is kept in step with every assignment; a null or empty target
				// path counts as not Unix.
				IsTargetPathUnix = PathHelper.IsUnixPath(value);
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether the total file count should be validated against the total file count of the last batch file.
		/// </summary>
		public bool ValidateTotalFileCount { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the target path is Unix based.
		/// </summary>
		internal bool IsTargetPathUnix { get; private set; }

		/// <summary>
		/// Invokes the serialized event.
		/// </summary>
		/// <param name="batch">The serialized path.</param>
		internal void PublishSerializedPaths(SerializedBatch batch)
		{
			// ReSharper disable once ConstantConditionalAccessQualifier
			Serialized?.Invoke(this, new SerializedPathsEventArgs(batch));
		}

		/// <summary>
		/// Invokes the path error event.
		/// </summary>
		/// <param name="path">The file or directory path.</param>
		/// <param name="error">The error that occured during the scan.</param>
		internal void PublishPathError(string path, Exception error)
		{
			// ReSharper disable once ConstantConditionalAccessQualifier
			PathError?.Invoke(this, new EnumeratedPathErrorEventArgs(path, error));
		}

		/// <summary>
		/// Publishes the progress event.
		/// </summary>
		/// <param name="force">A value indicating whether to ignore the <see cref="ProgressRateSeconds"/> value and force a publish.</param>
		/// <param name="storage">The path search storage instance.</param>
		internal void PublishProgress(bool force, PathSearchStorage storage)
		{
			// A forced publish bypasses the rate check, so callers can always emit a final
			// progress event regardless of timing.
			if (!force && !ShouldPublishProgress())
			{
				return;
			}

			// The search rate is files per second since the storage start time; for example 500
			// files after 2 seconds gives 250.
			double searchRate = PathEnumeratorHelper.CalculateSearchRateFps(storage.TotalFiles, (DateTime.Now - storage.StartTime).TotalSeconds);

			// ReSharper disable once ConstantConditionalAccessQualifier
			Progress?.Invoke(this, new EnumeratedPathsEventArgs(storage.TotalDirectories, storage.TotalBytes, storage.TotalFiles, storage.PathErrors.Count, searchRate));

			// The timestamp is set after the event handlers run, so slow handlers push the next
			// throttled publish further out.
			lock (SyncRoot)
			{
				searchProgressTimestamp = DateTime.Now;
			}
		}

		/// <summary>
		/// Returns true for the first publish and whenever ProgressRateSeconds is zero or negative,
		/// which disables throttling.
		/// </summary>
		private bool ShouldPublishProgress()
		{
			lock (SyncRoot)
			{
				// The lock is static and shared by all contexts, so timestamp reads and writes are
				// serialized across instances.
				if (searchProgressTimestamp == null || ProgressRateSeconds <= 0)
				{
					return true;
				}

				// ReSharper disable once PossibleInvalidOperationException
				return (DateTime.Now - searchProgressTimestamp.Value).TotalSeconds >= ProgressRateSeconds;
			}
		}
	}
}
