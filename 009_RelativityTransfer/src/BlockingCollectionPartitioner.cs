namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Threading;

	/// <summary>
	/// Lets Parallel.ForEach consume a blocking collection while it is still being filled: each item is
	/// taken by one worker, and the loop ends once adding is completed and the collection is empty.
	/// </summary>
	internal sealed class BlockingCollectionPartitioner<T> : Partitioner<T>
	{
		private readonly BlockingCollection<T> collection;

		private readonly CancellationToken token;

		public BlockingCollectionPartitioner(BlockingCollection<T> collection, CancellationToken token)
		{
			this.collection = collection ?? throw new ArgumentNullException(nameof(collection));
			this.token = token;
		}

		public override bool SupportsDynamicPartitions => true;

		public override IList<IEnumerator<T>> GetPartitions(int partitionCount)
		{
			if (partitionCount < 1)
			{
				throw new ArgumentOutOfRangeException(nameof(partitionCount));
			}

			IEnumerable<T> dynamicPartitioner = this.GetDynamicPartitions();
			var partitions = new List<IEnumerator<T>>();
			for (int i = 0; i < partitionCount; i++)
			{
				partitions.Add(dynamicPartitioner.GetEnumerator());
			}

			return partitions;
		}

		public override IEnumerable<T> GetDynamicPartitions()
		{
			return this.collection.GetConsumingEnumerable(this.token);
		}
	}
}
