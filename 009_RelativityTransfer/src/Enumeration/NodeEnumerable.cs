/*
 * Turns one source node into a sequence that can be iterated again. Every GetEnumerator call
 * builds a new NativeNodeEnumerator, which opens its own search handle when constructed, so each
 * foreach starts a fresh listing.
 */
using System.Collections;
using System.Collections.Generic;
using System.Threading;

using Relativity.Transfer.Enumeration.Interfaces;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration
{
	internal class NodeEnumerable : IEnumerable<INode>
	{
		private readonly INode _sourceNode;
		private readonly INodeFactory _nodeFactory;
		private readonly ITransferLog _logger;
		private readonly CancellationToken _token;
		private readonly INativeMethods _nativeMethods;

		internal NodeEnumerable(INode sourceNode, INodeFactory nodeFactory, INativeMethods nativeMethods, ITransferLog logger, CancellationToken token)
		{
			_sourceNode = sourceNode;
			_nodeFactory = nodeFactory;
			_nativeMethods = nativeMethods;
			_logger = logger;
			_token = token;
		}

		public IEnumerator<INode> GetEnumerator()
		{
			// The token captured at construction is shared by every enumerator, so once it is
			// cancelled each later iteration throws on its first MoveNext.
			return new NativeNodeEnumerator(_sourceNode, _nodeFactory, _nativeMethods, _logger, _token);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
	}
}
