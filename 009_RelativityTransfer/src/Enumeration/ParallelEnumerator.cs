/*
 * Walks a set of root nodes in parallel and streams the files and empty directories found to a
 * single consumer. A background task runs Parallel.ForEach over a shared queue of nodes still to
 * list. Each body lists one node through the node enumerable factory, adds results to a
 * BlockingCollection and queues other nodes for a later pass. The consumer reads the collection
 * through an iterator, and a producer failure is carried in a StrongBox and rethrown there. Each
 * GetEnumerator call gets its own queue, collection and box.
 */
namespace Relativity.Transfer.Enumeration
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Linq;
	using System.Runtime.CompilerServices;
	using System.Runtime.ExceptionServices;
	using System.Text;
	using System.Threading;
	using Relativity.Transfer.Enumeration.Interfaces;
	using System.Threading.Tasks;
	using Relativity.DataTransfer.Nodes;
	using Relativity.Transfer.Resources;

	internal class ParallelEnumerator : IEnumeratorProvider
	{
		private readonly INodeEnumerableFactory _nodeEnumerableFactory;
		private readonly ITransferLog _logger;

		public ParallelEnumerator(
			INodeEnumerableFactory nodeEnumerableFactory,
			ITransferLog logger)
		{
			_nodeEnumerableFactory = nodeEnumerableFactory;
			_logger = logger;
		}

		/// <summary>
		/// The producer task starts here, before the first MoveNext, so listing begins as soon as
		/// an enumerator is requested.
		/// </summary>
		public IEnumerator<INode> GetEnumerator(IEnumerable<INode> nodes, CancellationToken token)
		{
			var assertedNodes = AssertAndLog(nodes);
			// Caught exception by a producer, kept apart for each run.
			var caughtException = new StrongBox<Exception>();
			var producedNodes = CreateProducers(assertedNodes, caughtException, token);

			return GetEnumeratorForConsumer(producedNodes, caughtException);
		}

		private BlockingCollection<INode> CreateProducers(IEnumerable<INode> nodes, StrongBox<Exception> caughtException, CancellationToken token)
		{
			var parallelOptions = ParallelHelper.CreateDefaultOptions(token);
			_logger.LogInformation("Enumeration is going to be run on max degree of parallelism of {MaxDegreeOfParallelism}.", parallelOptions.MaxDegreeOfParallelism);
			// Created without a bound, so Add never waits for the consumer to catch up.
			var producedNodes = new BlockingCollection<INode>();
			var nodesToEnumerate = new ConcurrentQueue<INode>();
			Enqueue(nodes, nodesToEnumerate);

			Task.Run(() =>
			{
				_logger.LogInformation("Producer task is running - enumeration is started.");
				try
				{
					// Classic producer/consumer pattern where the consumers (Parallel.ForEach)
					// might change the source (_nodestoEnumerate) by adding more items to enumerate.
					// The first cycle always contains data because of the enqueue a few lines above
					while (nodesToEnumerate.Any())
					{
						// Enumerating a ConcurrentQueue takes a snapshot, so each pass runs one
						// body per node queued at its start. Example: root A with subdirectories B
						// and C holding only files: pass one lists A and queues B and C, pass two
						// lists both, and the loop ends.
						Parallel.ForEach(nodesToEnumerate, parallelOptions, (_, __, ___) =>
						{
							EnumerateNode(producedNodes, nodesToEnumerate, token);
						});
					}
				}
				catch (OperationCanceledException e) // If the enumeration is cancelled. Caught in the most outer scope. This avoids every consumer
				{
					// The box stays empty, so the consumer's sequence just ends without an error.
					_logger.LogError(e, "Enumeration was cancelled by the client via cancellation token.");
				}
				catch (Exception e) // Any other exception. Usually an aggregate exception because the enumeration consumes exceptions.
				{
					// Stored before the finally block completes the collection, so the consumer's
					// final check after its foreach sees it.
					caughtException.Value = e;
					_logger.LogError(e, "Exception occured during enumeration.");
					throw;
				}
				finally
				{
					// Completes the collection on success, cancellation and failure alike, so the
					// consumer's blocking foreach always ends.
					producedNodes.CompleteAdding();
					_logger.LogInformation("Producer task finished - enumeration is completed. Nodes left to enumerate = {NodesToEnumerate}.", nodesToEnumerate.Count);
				}
			});
			return producedNodes;
		}

		private IEnumerator<INode> GetEnumeratorForConsumer(BlockingCollection<INode> producedNodes, StrongBox<Exception> caughtException)
		{
			// Blocks until a node arrives or adding completes. The box is checked before each
			// node, so a failure stops the consumer at its next read even with nodes still
			// buffered.
			foreach (var node in producedNodes.GetConsumingEnumerable())
			{
				ThrowCaughtExceptionToConsumer(caughtException.Value);
				yield return node;
			}

			// Catches a failure stored after the last node was taken.
			ThrowCaughtExceptionToConsumer(caughtException.Value);
		}

		private static void ThrowCaughtExceptionToConsumer(Exception exception)
		{
			if (exception == null)
			{
				//Don't throw an exception if there isn't one captured
				return;
			}
			if (exception is AggregateException aggregateException)
			{
				// ExceptionDispatchInfo keeps the original stack trace on rethrow.
				ExceptionDispatchInfo.Capture(UnwrapAggregateException(aggregateException)).Throw();
			}
			else
			{
				ExceptionDispatchInfo.Capture(exception).Throw();
			}
		}

		private static Exception UnwrapAggregateException(AggregateException aggregateException)
		{
			// Flattening merges nested aggregates; a single remaining inner exception is rethrown
			// on its own.
			var flatten = aggregateException.Flatten();
			switch (flatten.InnerExceptions.Count)
			{
				case 0:
					return aggregateException;
				case 1:
					return flatten.InnerExceptions[0];
				// Example: inner messages "Access denied", "Access denied" and "Path too long"
				// give a two-line message, with the original aggregate kept as the inner
				// exception.
				default:
					var messages = new StringBuilder();

					// We want to get the unique messages because concurrency leat to duplicated exceptions
					foreach (var message in flatten.InnerExceptions.Select(x => x.Message).Distinct())
					{
						messages.AppendLine(message);
					}

					// Catching and rethrowing because non-concurrent consumers don't check for aggregatexceptions
					return new EnumerationException(messages.ToString(), aggregateException);
			}
		}

		private void EnumerateNode(BlockingCollection<INode> producedNodes, ConcurrentQueue<INode> nodesToEnumerate, CancellationToken token)
		{
			// Each body takes whichever node is at the head of the queue, not the snapshot item it
			// was handed.
			if (!nodesToEnumerate.TryDequeue(out var nodeToEnumerate))
			{
				_logger.LogWarning("Failed to acquire node to enumerate. Nodes left to enumerate = {NodesToEnumerate}", nodesToEnumerate.Count);
				return;
			}

			// The native listing runs here, on a Parallel.ForEach worker thread.
			foreach (var enumeratedNode in _nodeEnumerableFactory.Create(nodeToEnumerate, token))
			{
				switch (enumeratedNode)
				{
					case IFile _:
						PushResult(producedNodes, token, enumeratedNode);
						break;
					// Files and empty directories are final results; any other node, such as a
					// directory yielded as non-empty, is queued for a later pass.
					case IExtendedDirectory directory when directory.IsEmpty:
						PushResult(producedNodes, token, enumeratedNode);
						break;
					default:
						PushToEnumerate(nodesToEnumerate, enumeratedNode);
						break;
				}
			}
		}

		private static void PushToEnumerate(ConcurrentQueue<INode> nodesToEnumerate, INode enumeratedNode)
		{
			nodesToEnumerate.Enqueue(enumeratedNode as IDirectory);
		}

		private static void PushResult(BlockingCollection<INode> producedNodes, CancellationToken token, INode enumeratedNode)
		{
			// Throws OperationCanceledException once the token is cancelled.
			producedNodes.Add(enumeratedNode, token);
		}

		private static void Enqueue(IEnumerable<INode> nodes, ConcurrentQueue<INode> nodesToEnumerate)
		{
			foreach (var node in nodes)
			{
				nodesToEnumerate.Enqueue(node);
			}
		}

		private IEnumerable<INode> AssertAndLog(IEnumerable<INode> nodes)
		{
			Assertions.RequireNonNull(nodes, nameof(nodes));
			// The sequence is read here, by Count and again when queued, so it must yield the same
			// nodes each time.
			var concatenatedPaths = string.Join(", ", nodes.Select(x => x.AbsolutePath));
			_logger.LogInformation("Enumeration of {NodesCount} elements requested: {concatenatedPaths}", nodes.Count(), concatenatedPaths, LogRedaction.OnPositions(new[] { 1 }));

			return nodes;
		}
	}
}
