namespace Relativity.Transfer.Enumeration
{
	using System;
	using System.Collections.Generic;
	using System.Threading;

	using Relativity.Transfer.Enumeration.Interfaces;
	using Relativity.DataTransfer.Nodes;

	/// <summary>
	/// Orchestrates enumeration for transfer files that are defined as a list of nodes.
	/// </summary>
	/// <remarks>
	/// Orchestrator is expected to take care of whole enumeration domain.
	///	Orchestrator's responsibility includes:
	///		- aggregating enumerators (composite)
	///		- determining the type of enumerator that should be used (for example local or relavity fileshare)
	///		- apply enumerator decorators, such as filtering, notifications, validations etc (decorator).
	/// </remarks>
	public class EnumerationOrchestrator : IEnumerationOrchestrator
	{
		private readonly IEnumeratorProvider _enumeratorProvider;
		private readonly IEnumerable<INode> _sourceNodes;

		/// <summary>
		/// Initializes a new instance of the <see cref="EnumerationOrchestrator"/> class.
		/// </summary>
		/// <param name="enumeratorProvider">The enumerator provider.</param>
		/// <param name="sourceNodes">Nodes requested for enumeration.</param>
		internal EnumerationOrchestrator(IEnumeratorProvider enumeratorProvider, IEnumerable<INode> sourceNodes)
		{
			Assertions.RequireNonNull(sourceNodes, nameof(sourceNodes));

			// The provider is not null-checked here; a null provider only fails on the first
			// enumeration.
			this._enumeratorProvider = enumeratorProvider;
			this._sourceNodes = sourceNodes;
		}

		/// <summary>
		/// Lazy iteration over transfer files (directories are skipped) that are defined as list of nodes.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>Lazily iterated collection of transfer files.</returns>
		public IEnumerable<INode> LazyEnumerate(CancellationToken token)
		{
			// Disposing the enumerator at the end of iteration, or when the caller stops early,
			// releases whatever the provider chain holds, such as native find handles.
			using (var nodeEnumerator = _enumeratorProvider.GetEnumerator(this._sourceNodes, token))
			{
				while (nodeEnumerator.MoveNext())
				{
					yield return nodeEnumerator.Current;
				}
			}
		}

		/// <summary>
		/// This method runs enumeration of the <see cref="_sourceNodes"/> internal node list, which is defined by the client in the constructor of the orchestrator. 
		/// </summary>
		/// <remarks>
		/// This method serves as a shortcut for the standard flow, which is:
		/// <code>
		/// orchestrator.LazyEnumerate(token).all(x=> true);
		/// </code>
		/// In addition - for all Sync CLI this method should be preferable.
		/// </remarks>
		/// <param name="token">The cancellation token.</param>
		public void ExecuteEnumerate(CancellationToken token)
		{
			// Drains the whole chain so that decorators such as statistics, filters and batch
			// creation run for every node without the caller keeping any results.
			foreach (var _ in this.LazyEnumerate(token))
			{
			}
		}
	}

	/// <summary>
	/// Holder for distinct file, volume and empty directory enumeration statistics;
	/// </summary>
	public class EnumerationStatistic
	{
		/// <summary>
		/// Values are a snapshot of running totals taken when the instance is built; later growth
		/// of the counts does not change it.
		/// </summary>
		internal EnumerationStatistic(long totalFiles, long totalBytes, long totalEmptyDirectories)
		{
			this.TotalFiles = totalFiles;
			this.TotalBytes = totalBytes;
			this.TotalEmptyDirectories = totalEmptyDirectories;
		}

		/// <summary>
		/// Gets the total files found during enumeration - directories are excluded.
		/// </summary>
		public long TotalFiles { get; }

		/// <summary>
		/// Gets the total bytes found during enumeration - sum of all bytes for all enumerated files.
		/// </summary>
		public long TotalBytes { get; }

		/// <summary>
		/// Gets the total empty directories found during enumeration - directories are included only if they are empty.
		/// </summary>
		public long TotalEmptyDirectories { get; }
	}
}
