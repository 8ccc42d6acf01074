using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	///     Encapsulates logic for formation of node batches.
	/// </summary>
	public interface IBatchAggregator
	{
		/// <summary>
		/// Forms a new batch.
		/// </summary>
		void CreateBatch();

		/// <summary>
		/// Adds a new node to the pending batch and updates its attributes.
		/// </summary>
		/// <param name="node">The node to be appended.</param>
		void AddToBatch(INode node);
	}
}
