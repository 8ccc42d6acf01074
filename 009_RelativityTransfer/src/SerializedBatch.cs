using System;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a batch file containing serialized paths.
	/// </summary>
	public sealed class SerializedBatch
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="SerializedBatch" /> class.
		/// </summary>
		public SerializedBatch()
		{
			this.BatchNumber = 0;
			this.File = null;
			// A new batch assumes local paths until told otherwise.
			this.LocalPaths = true;
			this.MinSourcePathId = 0;
			this.MaxSourcePathId = 0;
			this.TotalBatchCount = 0;
			this.TotalByteCount = 0;
			this.TotalDirectoryCount = 0;
			this.TotalFileCount = 0;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SerializedBatch" /> class.
		/// </summary>
		/// <param name="source">A batch to copy values from.</param>
		/// <exception cref="ArgumentNullException">When <paramref name="source"/> is null.</exception>
		public SerializedBatch(SerializedBatch source)
		{
			if (source == null)
			{
				throw new ArgumentNullException(nameof(source));
			}

			// Every property is copied here. A property added to the class must also be added to
			// this list, or copies will silently drop it.
			this.BatchNumber = source.BatchNumber;
			// Strings are immutable, so sharing the path does not tie the two batches together.
			this.File = source.File;
			this.LocalPaths = source.LocalPaths;
			this.MinSourcePathId = source.MinSourcePathId;
			this.MaxSourcePathId = source.MaxSourcePathId;
			this.TotalBatchCount = source.TotalBatchCount;
			this.TotalByteCount = source.TotalByteCount;
			this.TotalDirectoryCount = source.TotalDirectoryCount;
			this.TotalFileCount = source.TotalFileCount;
		}

		/// <summary>
		/// Gets the batch number.
		/// </summary>
		/// <value>The batch number.</value>
		public int BatchNumber { get; internal set; }

		/// <summary>
		/// Gets the file containing a batch of serialized paths.
		/// </summary>
		/// <value>The file that contains the batch of paths.</value>
		public string File { get; internal set; }

		/// <summary>
		/// Gets a value indicating whether the source paths are local.
		/// </summary>
		/// <value><c>true</c> if local paths; otherwise, <c>false</c> if UNC paths.</value>
		public bool LocalPaths { get; internal set; }

		/// <summary>
		/// Gets the oldest path identifier.
		/// </summary>
		/// <value>The oldest path identifier.</value>
		public long MinSourcePathId { get; internal set; }

		/// <summary>
		/// Gets the newest path identifier.
		/// </summary>
		/// <value>The newest path identifier.</value>
		public long MaxSourcePathId { get; internal set; }

		/// <summary>
		/// Gets the number of batches.
		/// </summary>
		/// <value>The number of batches.</value>
		public int TotalBatchCount { get; internal set; }

		/// <summary>
		/// Gets the total number of bytes in the batch.
		/// </summary>
		/// <value>The total number of bytes.</value>
		/// <remarks>Directories don't have a defined size in bytes.</remarks>
		public long TotalByteCount { get; internal set; }

		/// <summary>
		/// Gets the number of directories in a batch.
		/// </summary>
		/// <value>The total number of directories.</value>
		public long TotalDirectoryCount { get; internal set; }

		/// <summary>
		/// Gets the number of files in a batch.
		/// </summary>
		/// <value>The total number of files.</value>
		public long TotalFileCount { get; internal set; }

		/// <summary>
		/// Creates a clone of the current instance.
		/// </summary>
		/// <returns>The copy of current instance.</returns>
		public SerializedBatch DeepCopy()
		{
			// All members are values or strings, so the member-wise copy in the constructor is
			// fully independent of this instance.
			return new SerializedBatch(this);
		}
	}
}
