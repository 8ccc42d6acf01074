/*
 * Wraps another enumerator provider and applies the given node filters to its enumerator through
 * the WithFilters operator. For each node and filter pair the operator hands to the callback, an
 * EnumerationIssue is reported to the issue handler. The issue carries the node's absolute path
 * and the filter's message.
 */
namespace Relativity.Transfer.Enumeration
{
	using System.Collections.Generic;
	using System.Threading;

	using Relativity.Transfer.Enumeration.Filters;
	using Relativity.Transfer.Enumeration.Interfaces;
	using Relativity.Transfer.Enumeration.Operators;
	using Relativity.DataTransfer.Nodes;

	internal class EnumerationWithFilters : IEnumeratorProvider
	{
		private readonly IEnumerationHandler<EnumerationIssue> _enumerationIssueHandler;
		private readonly IEnumeratorProvider _enumeratorProvider;
		private readonly IEnumerable<INodeFilter> _filters;

		internal EnumerationWithFilters(IEnumeratorProvider enumeratorProvider, IEnumerable<INodeFilter> filters, IEnumerationHandler<EnumerationIssue> enumerationIssueHandler)
		{
			this._enumeratorProvider = enumeratorProvider;
			this._filters = filters;
			this._enumerationIssueHandler = enumerationIssueHandler;
		}

		/// <inheritdoc/>
		public IEnumerator<INode> GetEnumerator(IEnumerable<INode> nodes, CancellationToken token)
		{
			// The same nodes and token go to the inner provider, and the token is also passed to
			// WithFilters. Reporting through a SynchronousHandler runs its action inside this
			// callback.
			return this._enumeratorProvider
				.GetEnumerator(nodes, token)
				.WithFilters(this._filters, (node, filter) => this._enumerationIssueHandler.Report(new EnumerationIssue(node.AbsolutePath, filter.Message)), token);
		}
	}
}
