namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>
	/// Represents a path enumeration result.
	/// </summary>
	public class EnumeratedPathsResult
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="EnumeratedPathsResult"/> class.
		/// </summary>
		/// <param name="searchPaths">The paths which form the search basis.</param>
		/// <param name="paths">The validate paths.</param>
		/// <param name="errorPaths">The invalid paths.</param>
		/// <param name="totalDirectories">The total number of directory paths in the path enumeration.</param>
		/// <param name="localPaths">Value indicating whether paths are local or remote.</param>
		/// <param name="elapsed">The amount of elapsed time during the path enumeration.</param>
		/// <exception cref="ArgumentNullException"><paramref name="searchPaths"/> or <paramref name="paths"/> is <c>null</c>.</exception>
		public EnumeratedPathsResult(IEnumerable<string> searchPaths, IEnumerable<TransferPath> paths, IEnumerable<ErrorPath> errorPaths, long totalDirectories, bool localPaths, TimeSpan elapsed)
		{
			if (searchPaths == null)
			{
				throw new ArgumentNullException("searchPaths");
			}

			if (paths == null)
			{
				throw new ArgumentNullException("paths");
			}

			// Inputs are copied, so later changes to the source sequences do not affect this
			// result. A null errorPaths becomes an empty list.
			this.SearchPaths = new List<string>(searchPaths);
			this.Elapsed = elapsed;
			this.ErrorPaths = errorPaths != null ? new List<ErrorPath>(errorPaths) : new List<ErrorPath>();

			// Materialized once so the totals below do not re-enumerate a lazy sequence.
			List<TransferPath> pathList = paths.ToList();
			this.LocalPaths = localPaths;
			this.Paths = pathList;
			// Bytes are summed over every path, but only File-flagged entries count as files. Two
			// files of 100 and 50 bytes plus one directory of 0 give 150 bytes and 2 files.
			this.TotalByteCount = pathList.Sum(x => x.Bytes);
			// Taken from the argument, not counted from the paths.
			this.TotalDirectoryCount = totalDirectories;
			this.TotalFileCount = pathList.Count(x => x.PathAttributes.HasFlag(TransferPathAttributes.File));
		}

		/// <summary>
		/// Gets a value indicating whether  the path is a local (client) path.
		/// </summary>
		public bool LocalPaths { get; }

		/// <summary>
		/// Gets the elapsed path enumeration time.
		/// </summary>
		public TimeSpan Elapsed { get; }

		/// <summary>
		/// Gets the error paths.
		/// </summary>
		public IEnumerable<ErrorPath> ErrorPaths { get; }

		/// <summary>
		/// Gets the client paths that were enumerated.
		/// </summary>
		public IEnumerable<TransferPath> Paths { get; }

		/// <summary>
		/// Gets the paths which form the search basis.
		/// </summary>
		public IEnumerable<string> SearchPaths { get; }

		/// <summary>
		/// Gets the search rate in files per second (FPS).
		/// </summary>
		public double SearchRateFps
		{
			get
			{
				// Recomputed on every read from all paths, directories included, not just files.
				return PathEnumeratorHelper.CalculateSearchRateFps(this.Paths.Count(), this.Elapsed.TotalSeconds);
			}
		}

		/// <summary>
		/// Gets the total byte count found for all paths.
		/// </summary>
		public long TotalByteCount { get; }

		/// <summary>
		/// Gets the total number of directory paths found for all paths.
		/// </summary>
		public long TotalDirectoryCount { get; }

		/// <summary>
		/// Gets the total number of file paths found across all paths.
		/// </summary>
		public long TotalFileCount { get; }
	}
}
