/*
 * Collects the nodes of one batch in insertion order and keeps running totals of files,
 * directories and bytes, which BatchLimits reads to decide whether the next node fits.
 */
using Relativity.DataTransfer.Nodes;
using System.Collections.Generic;

namespace Relativity.Transfer.Enumeration.Batches
{
	internal class BatchNodesBuffer
	{
		public long CurrentBatchBytesSize { get; private set; }

		public long FilesInCurrentBatch { get; private set; }

		public long DirectoriesInCurrentBatch { get; private set; }

		readonly IList<INode> _buffer = new List<INode>();

		public BatchNodesBuffer()
		{
			this.FilesInCurrentBatch = 0;
			this.DirectoriesInCurrentBatch = 0;
			this.CurrentBatchBytesSize = 0;
		}

		public void Add(DataTransfer.Nodes.INode node)
		{
			var file = node as IFile;
			// Any node that is not an IFile is counted as a directory and adds zero bytes.
			long byteSize = (node as IFile)?.Size ?? 0L;
			this._buffer.Add(node);

			if (file != null)
			{
				this.FilesInCurrentBatch++;
			}
			else
			{
				this.DirectoriesInCurrentBatch++;
			}

			this.CurrentBatchBytesSize += byteSize;
		}

		public IEnumerable<INode> GetNodes()
		{
			return this._buffer;
		}

		public int Count()
		{
			return this._buffer.Count;
		}
	}
}
