using System.Collections.Generic;
using System.Threading;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// Runs the enumeration of the nodes requested for a transfer.
	/// </summary>
	public interface IEnumerationOrchestrator
	{
		/// <summary>
		/// Lazily enumerates the transfer's files and empty directories.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The nodes found.</returns>
		IEnumerable<INode> LazyEnumerate(CancellationToken token);

		/// <summary>
		/// Runs the whole enumeration.
		/// </summary>
		/// <param name="token">The cancellation token.</param>
		void ExecuteEnumerate(CancellationToken token);
	}
}
