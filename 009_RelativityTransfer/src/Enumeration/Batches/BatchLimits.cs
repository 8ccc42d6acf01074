/*
 * Decides whether a node may join the current batch by capping both the number of buffered entries
 * and their total bytes; the parameterless constructor takes both caps from the global settings.
 */
using Relativity.Transfer.Enumeration.Interfaces;
using System;

namespace Relativity.Transfer.Enumeration.Batches
{
	internal class BatchLimits : IBatchLimits
	{
		private readonly int _maxPathsNumber;
		private readonly long _maxBytesSize;

		public BatchLimits() : this(GlobalSettings.Instance.MaxFilesPerBatch, GlobalSettings.Instance.MaxBytesPerBatch)
		{
		}

		public BatchLimits(int maxPathsNumber, long maxBytesSize)
		{
			this._maxPathsNumber = maxPathsNumber;
			this._maxBytesSize = maxBytesSize;
		}

		/// <inheritdoc />
		public bool FitsInBatch(Relativity.DataTransfer.Nodes.INode node, BatchNodesBuffer buffer)
		{
			long nodeByteSize = (node as DataTransfer.Nodes.IFile)?.Size ?? 0L;

			bool exceedsMaxPathBufferEntries = buffer.Count() >= this._maxPathsNumber;
			// A node that is not an IFile adds zero bytes. Example: with a 100-byte cap and 90
			// bytes buffered, a 15-byte file gives 105 > 100, so it does not fit.
			bool exceedsMaxPathBufferSize = buffer.CurrentBatchBytesSize + nodeByteSize > this._maxBytesSize;
			return !(exceedsMaxPathBufferEntries | exceedsMaxPathBufferSize);
		}
	}
}
