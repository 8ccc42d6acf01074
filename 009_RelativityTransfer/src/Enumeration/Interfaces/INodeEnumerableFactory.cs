using System.Collections.Generic;
using System.Threading;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// Creates the sequence of the nodes one directory level holds.
	/// </summary>
	internal interface INodeEnumerableFactory
	{
		/// <summary>
		/// Creates the sequence of the nodes directly under <paramref name="sourceNode"/>.
		/// </summary>
		/// <param name="sourceNode">The node to list.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The nodes found.</returns>
		IEnumerable<INode> Create(INode sourceNode, CancellationToken token);
	}
}
