namespace Relativity.Transfer.Enumeration
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;

	using Relativity.DataTransfer.Nodes;
	using Relativity.Transfer.Enumeration.Adapters;
	using Relativity.Transfer.Enumeration.Batches;
	using Relativity.Transfer.Enumeration.Filters;
	using Relativity.Transfer.Enumeration.Interfaces;
	using Relativity.Transfer.Enumeration.Native;
	using Relativity.Transfer.Paths;

	/// <summary>
	/// Builds an <see cref="IEnumerationOrchestrator"/> that enumerates local paths in parallel through the native
	/// node enumerators, leaves out the paths too long for the target, counts what it finds and writes it into batch files.
	/// </summary>
	public class EnumerationBuilder
	{
		private IEnumerable<string> _sourcePaths;
		private string _targetPath;
		private TransferDirection _direction = TransferDirection.Upload;
		private string _batchFolder;
		private int? _maxFilesPerBatch;
		private long? _maxBytesPerBatch;
		private IEnumerationHandler<EnumerationIssue> _issueHandler = new SynchronousHandler<EnumerationIssue>(issue => { });
		private IEnumerationHandler<EnumerationStatistic> _statisticsHandler = new SynchronousHandler<EnumerationStatistic>(statistic => { });
		private IEnumerationHandler<SerializedBatch> _batchHandler = new SynchronousHandler<SerializedBatch>(batch => { });
		private ITransferLog _log = new NullTransferLog();

		/// <summary>
		/// Sets the local folders to enumerate; the batches' target paths keep each folder's name under the target folder.
		/// </summary>
		public EnumerationBuilder WithSourcePaths(params string[] sourcePaths)
		{
			this._sourcePaths = sourcePaths;
			return this;
		}

		/// <summary>
		/// Sets the target folder that the batches' target paths are made under.
		/// </summary>
		public EnumerationBuilder WithTargetPath(string targetPath)
		{
			this._targetPath = targetPath;
			return this;
		}

		/// <summary>
		/// Sets the direction written into the batches' paths; <see cref="TransferDirection.Upload"/> by default.
		/// </summary>
		public EnumerationBuilder WithDirection(TransferDirection direction)
		{
			this._direction = direction;
			return this;
		}

		/// <summary>
		/// Sets the existing folder that the batch files are written into.
		/// </summary>
		public EnumerationBuilder WithBatchFolder(string batchFolder)
		{
			this._batchFolder = batchFolder;
			return this;
		}

		/// <summary>
		/// Sets the most files and bytes a batch holds; the global settings' limits by default.
		/// </summary>
		public EnumerationBuilder WithBatchLimits(int maxFilesPerBatch, long maxBytesPerBatch)
		{
			this._maxFilesPerBatch = maxFilesPerBatch;
			this._maxBytesPerBatch = maxBytesPerBatch;
			return this;
		}

		/// <summary>
		/// Sets the handler of the paths the enumeration leaves out.
		/// </summary>
		public EnumerationBuilder WithIssueHandler(IEnumerationHandler<EnumerationIssue> issueHandler)
		{
			this._issueHandler = issueHandler;
			return this;
		}

		/// <summary>
		/// Sets the handler of the running totals, reported after every node.
		/// </summary>
		public EnumerationBuilder WithStatisticsHandler(IEnumerationHandler<EnumerationStatistic> statisticsHandler)
		{
			this._statisticsHandler = statisticsHandler;
			return this;
		}

		/// <summary>
		/// Sets the handler of each batch file written.
		/// </summary>
		public EnumerationBuilder WithBatchHandler(IEnumerationHandler<SerializedBatch> batchHandler)
		{
			this._batchHandler = batchHandler;
			return this;
		}

		/// <summary>
		/// Sets the log.
		/// </summary>
		public EnumerationBuilder WithLog(ITransferLog log)
		{
			this._log = log;
			return this;
		}

		/// <summary>
		/// Builds the orchestrator: filtered, counted, then batched.
		/// </summary>
		/// <returns>The orchestrator; a source folder that does not exist fails its enumeration with <see cref="PathDoesNotExistException"/>.</returns>
		public IEnumerationOrchestrator Build()
		{
			Assertions.RequireNonNull(this._sourcePaths, nameof(this._sourcePaths));
			Assertions.RequireNonNull(this._targetPath, nameof(this._targetPath));
			Assertions.RequireNonNull(this._batchFolder, nameof(this._batchFolder));

			List<INode> sources = this._sourcePaths.Select(path => NodeFor(Path.GetFullPath(path))).ToList();
			var target = (IDirectory)NodeFor(this._targetPath);
			// The batches' target paths keep each source's own name, as the path-size filter measures them: they are
			// made relative to the deepest folder holding every source.
			INode root = sources.First().Parent;
			while (root != null && sources.Any(source => root.FindRelativePath(source) == null))
			{
				root = root.Parent;
			}

			var parameters = new BatchingParameters(root, target, (IDirectory)NodeFor(Path.GetFullPath(this._batchFolder)), this._direction);
			var aggregator = new BatchAggregator(
				parameters,
				this._batchHandler,
				this._log,
				new JsonFileSerializer(),
				this._maxFilesPerBatch ?? GlobalSettings.Instance.MaxFilesPerBatch,
				this._maxBytesPerBatch ?? GlobalSettings.Instance.MaxBytesPerBatch);
			var provider = new EnumerationWithBatches(
				new EnumerationWithStatistics(
					new EnumerationWithFilters(
						new ParallelEnumerator(new NodeEnumerableFactory(new CachedNodeFactory(), NativeMethodsFactory.Create(), this._log), this._log),
						new INodeFilter[] { new R1PathSizeFilter(sources, target) },
						this._issueHandler),
					this._statisticsHandler),
				aggregator,
				this._log);
			return new EnumerationOrchestrator(provider, sources);
		}

		/// <summary>
		/// A node for a local path: its root, then a directory node for each folder of the path.
		/// </summary>
		internal static INode NodeFor(string path)
		{
			string root = Path.GetPathRoot(path);
			INode node = new DirectoryNode(root, null, DateTime.MinValue);
			foreach (string name in path.Substring(root.Length).Split(new[] { '/', '\\' }, StringSplitOptions.RemoveEmptyEntries))
			{
				node = new DirectoryNode(name, node, DateTime.MinValue);
			}

			return node;
		}
	}
}
