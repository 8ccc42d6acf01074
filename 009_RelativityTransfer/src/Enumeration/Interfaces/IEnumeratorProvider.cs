using System.Collections.Generic;
using System.Threading;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// Supplies the enumerator of the nodes found under the requested nodes; decorators wrap one another.
	/// </summary>
	internal interface IEnumeratorProvider
	{
		/// <summary>
		/// Gets the enumerator of the nodes found under <paramref name="nodes"/>.
		/// </summary>
		/// <param name="nodes">The nodes requested for enumeration.</param>
		/// <param name="token">The cancellation token.</param>
		/// <returns>The enumerator; the caller disposes it.</returns>
		IEnumerator<INode> GetEnumerator(IEnumerable<INode> nodes, CancellationToken token);
	}
}
