using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Transfer
{

	/// <summary>
	/// Defines a serialized collection of batches.
	/// </summary>
	public sealed class SerializedPathsResult
	{
		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="SerializedPathsResult"/> class.
		/// </summary>
		/// <param name="searchPaths">The search paths.</param>
		/// <param name="batches">The Batches.</param>
		/// <param name="errorPaths">The error paths.</param>
		/// <param name="localPaths">The local paths flag.</param>
		/// <param name="elapsed">elapsed timespan.</param>
		/// <exception cref="System.ArgumentNullException">
		///  batches is null.-or-searchPaths is null.-or-errorPaths is null.
		/// </exception>
		public SerializedPathsResult(
			IEnumerable<string> searchPaths,
			IEnumerable<SerializedBatch> batches,
			IEnumerable<ErrorPath> errorPaths,
			bool localPaths,
			TimeSpan elapsed)
		{
			if (searchPaths == null)
			{
				throw new ArgumentNullException("searchPaths");
			}

			if (batches == null)
			{
				throw new ArgumentNullException("batches");
			}

			if (errorPaths == null)
			{
				throw new ArgumentNullException("errorPaths");
			}
			
			// The inputs are copied into new lists, so later changes to the caller's sequences do
			// not show through these properties.
			this.SearchPaths = new List<string>(searchPaths);
			this.Elapsed = elapsed;
			this.ErrorPaths = new List<ErrorPath>(errorPaths);
			// Materialized once so the sort, the count and the sums below all read the same
			// snapshot instead of enumerating the caller's sequence several times.
			var batchList = batches.ToList();
			this.LocalPaths = localPaths;
			// Batches are exposed in BatchNumber order whatever order the caller supplied them in.
			this.Batches = batchList.OrderBy(x => x.BatchNumber).ToList();
			
			// set the totalBatchCounts
			foreach (SerializedBatch batch in this.Batches)
			{
				// Every batch is told the size of the whole set, so each one can report, for
				// example, "batch 3 of 7" without a reference back to this result.
				batch.TotalBatchCount = batchList.Count;
			}

			// With no batches the Min and Max calls would throw on an empty sequence, so all
			// totals and path ids stay at zero instead.
			if (batchList.Count > 0)
			{
				this.TotalByteCount = batchList.Sum(x => x.TotalByteCount);
				this.TotalDirectoryCount = batchList.Sum(x => x.TotalDirectoryCount);
				this.TotalFileCount = batchList.Sum(x => x.TotalFileCount);
				this.MinSourcePathId = batchList.Min(x => x.MinSourcePathId);
				// The minimum and maximum are taken across batches, so the range spans every batch
				// even when batch ranges overlap or leave gaps.
				this.MaxSoucePathId = batchList.Max(x => x.MaxSourcePathId);
			}
		}

		#endregion Constructors

		#region Instance Properties

		/// <summary>
		/// Gets collection of <see cref="SerializedBatch"/>.
		/// </summary>
		public IList<SerializedBatch> Batches { get; }

		/// <summary>
		/// Gets a value indicating whether local or UNC paths. False means HTTP.
		/// </summary>
		public bool LocalPaths { get; }

		/// <summary>
		/// Gets the elapsed timespan.
		/// </summary>
		public TimeSpan Elapsed { get; }

		/// <summary>
		/// Gets the error paths.
		/// </summary>
		public IEnumerable<ErrorPath> ErrorPaths { get; }
		
		/// <summary>
		/// Gets or sets the smallest sourcePathArtifactId
		/// </summary>
		public long MinSourcePathId { get; set; }

		/// <summary>
		/// Gets or sets the largest sourcePathArtifactId
		/// </summary>
		public long MaxSoucePathId { get; set; }

		/// <summary>
		/// Gets  the original search path.
		/// </summary>
		public IEnumerable<string> SearchPaths { get; }

		/// <summary>
		/// Gets the rate in files per second.
		/// </summary>
		public double SearchRateFps => PathEnumeratorHelper.CalculateSearchRateFps(this.TotalFileCount, this.Elapsed.TotalSeconds);

		/// <summary>
		/// Gets the total file bytes.
		/// </summary>
		public long TotalByteCount { get; }

		/// <summary>
		/// Gets the total directory count.
		/// </summary>
		public long TotalDirectoryCount { get; internal set; }

		/// <summary>
		/// Gets the total file count.
		/// </summary>
		public long TotalFileCount { get; }
		
		#endregion Instance Properties
	}
}
