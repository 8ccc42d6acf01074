/*
 * Wraps another enumerator provider so that each node it yields is passed to the batch
 * aggregator's AddToBatch through the OnNext operator. Through OnFinish it then calls CreateBatch
 * and logs a message. Nothing is batched until a consumer advances the returned enumerator.
 */
using System.Collections.Generic;
using System.Threading;
using Relativity.Transfer.Enumeration.Interfaces;
using Relativity.Transfer.Enumeration.Operators;
using Relativity.DataTransfer.Nodes;

namespace Relativity.Transfer.Enumeration
{
	internal class EnumerationWithBatches : IEnumeratorProvider
	{
		private readonly IEnumeratorProvider _enumeratorProvider;
		private readonly IBatchAggregator _batchCreationStrategy;
		private readonly ITransferLog _log;

		public EnumerationWithBatches(IEnumeratorProvider enumeratorProvider, IBatchAggregator batchCreationStrategy, ITransferLog log)
		{
			_enumeratorProvider = enumeratorProvider;
			_batchCreationStrategy = batchCreationStrategy;
			_log = log;
		}

		public IEnumerator<INode> GetEnumerator(IEnumerable<INode> nodes, CancellationToken token)
		{
			return _enumeratorProvider
				.GetEnumerator(nodes, token)
				.OnNext(node => _batchCreationStrategy.AddToBatch(node), token)
				.OnFinish(() =>
				{
					// Registered as the finish callback, so it runs after the per-node AddToBatch
					// calls for this enumeration.
					_batchCreationStrategy.CreateBatch();
					_log.LogInformation("Batches were created and serialized.");
				}, token);
		}
	}
}
