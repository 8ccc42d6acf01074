using System;
namespace Relativity.Transfer
{
	using System.Diagnostics.CodeAnalysis;
	using System.IO;
	using System.Threading.Tasks;
	/// <summary>
	/// Defines a class that provides serialization (writing to disk) for a batch request path enumerator.
	/// </summary>
	internal class BatchSerializer : IBatchSerializer
	{
		/// <summary>
		/// Context is used for progress reports and for the search paths returned by
		/// CreateBatchAsync.
		/// </summary>
		private readonly PathEnumeratorContext context;
		private readonly IPathValidationProvider pathValidator;
		internal PathSearchStorage Storage { get; }
		/// <summary>
		/// Initializes a new instance of the <see cref="BatchSerializer"/> class.
		/// </summary>
		/// <param name="batchDirectory">The batch directory name (root).</param>
		/// <param name="context">Path enumerator context.</param>
		/// <param name="pathValidator">The path validation provider.</param>
		/// <param name="logger">The logger.</param>
		internal BatchSerializer(string batchDirectory, PathEnumeratorContext context, IPathValidationProvider pathValidator, ITransferLog logger)
			:this(batchDirectory, TransferDirection.Upload, context, pathValidator, logger)
		{
			
		}

		/// <summary>
		/// Only uploads mark stored paths as local; every other direction stores them as remote.
		/// </summary>
		internal BatchSerializer(string batchDirectory, TransferDirection direction, PathEnumeratorContext context, IPathValidationProvider pathValidator, ITransferLog logger)
		{
			if (context == null)
			{
				throw new ArgumentNullException(nameof(context));
			}

			if (pathValidator == null)
			{
				throw new ArgumentNullException(nameof(pathValidator));
			}

			if (logger == null)
			{
				throw new ArgumentNullException(nameof(logger));
			}

			this.pathValidator = pathValidator;
			this.context = context;
			this.Storage = new PathSearchStorage(context, new JsonFileSerializer(), logger)
			{
				BatchDirectory = batchDirectory,
				LocalPaths = direction == TransferDirection.Upload,
				StartTime = DateTime.Now
			};
		}

		/// <summary>
		/// Adds the path (target) to the current batch. If the batch is full, saves the batch to disk.
		/// </summary>
		/// <param name="path">The path to add.</param>
		public void AddTransferPath(TransferPath path)
		{
			PathValidationResult result = this.pathValidator.Validate(path);
			// Every path is stored along with its validation result, including ones that failed.
			this.Storage.Add(path, result);
			// Progress is published only for valid paths, so failures do not advance the reported
			// count.
			if (result.IsOk)
			{
				this.context.PublishProgress(false, this.Storage);
			}
		}

		/// <summary>
		/// Saves the enumerated source and target paths to disk and finishes the serialization process.
		/// </summary>
		/// <returns>The serialized paths information asynchronously.</returns>
		public Task<SerializedPathsResult> CreateBatchAsync()
		{
			// Passing true forces the final partial batch to be written even if it is not full.
			this.Storage.Save(true);
			// The work is synchronous; the task is already complete when returned.
			return Task.FromResult(new SerializedPathsResult(this.context.SearchPaths, this.Storage.SerializedPaths, this.Storage.PathErrors, true, DateTime.Now - this.Storage.StartTime));
		}
	}
}
