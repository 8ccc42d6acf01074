using Relativity.DataTransfer.Nodes;
using Relativity.Transfer.Enumeration.Batches;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// Holds the rules that decide whether a node can join the pending batch.
	/// </summary>
	internal interface IBatchLimits
	{
		/// <summary>
		/// Checks whether the specific <paramref name="node"/> can fit into the specific <paramref name="buffer"/> scheme.
		/// </summary>
		/// <param name="node">The node to be checked.</param>
		/// <param name="buffer">The buffer containing the batch scheme.</param>
		/// <returns>Value <c>true</c> means the scheme is not violated in case of potential addition.</returns>
		bool FitsInBatch(INode node, BatchNodesBuffer buffer);
	}
}
