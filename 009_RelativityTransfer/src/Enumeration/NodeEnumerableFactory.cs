/*
 * Binds one source node and a cancellation token to the shared node factory, native methods and
 * logger in a NodeEnumerable. Create touches no files; the native search starts only when the
 * returned sequence is iterated.
 */
using System.Collections.Generic;
using System.Threading;

using Relativity.Transfer.Enumeration.Interfaces;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration
{
	internal class NodeEnumerableFactory : INodeEnumerableFactory
	{
		private readonly ITransferLog _logger;
		private readonly INodeFactory _nodeFactory;
		private readonly INativeMethods _nativeMethods;

		public NodeEnumerableFactory(INodeFactory nodeFactory, INativeMethods nativeMethods, ITransferLog logger)
		{
			_nodeFactory = nodeFactory;
			_nativeMethods = nativeMethods;
			_logger = logger;
		}

		public IEnumerable<INode> Create(INode sourceNode, CancellationToken token)
		{
			return new NodeEnumerable(sourceNode, _nodeFactory, _nativeMethods, _logger, token);
		}
	}
}
