/*
 * An in-memory map from a long key to a TransferPath. Each key comes from
 * PrimaryKeyGenerator.CreateKey, which accepts either the path or a string. Two paths that produce
 * the same key share a single slot.
 */
namespace Relativity.Transfer
{
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>
	/// Keeps a request's paths in memory, keyed by their source path without regard to case.
	/// </summary>
	internal class TransferPathRepository : ITransferPathRepository
	{
		private readonly ConcurrentDictionary<long, TransferPath> paths = new ConcurrentDictionary<long, TransferPath>();

		public long Count => this.paths.Count;

		public void Clear()
		{
			this.paths.Clear();
		}

		public void Delete(TransferPath path)
		{
			this.paths.TryRemove(PrimaryKeyGenerator.CreateKey(path), out _);
		}

		public void Delete(JobTransferPath jobPath)
		{
			this.Delete(jobPath.Path);
		}

		public ICollection<TransferPath> SelectAll()
		{
			return this.paths.Values.ToList();
		}

		public TransferPath SelectByKey(string path)
		{
			return this.paths.TryGetValue(PrimaryKeyGenerator.CreateKey(path), out TransferPath value) ? value : null;
		}

		public void Upsert(TransferPath path)
		{
			// Insert or replace: a path whose key is already present overwrites the stored path
			// without error.
			this.paths[PrimaryKeyGenerator.CreateKey(path)] = path;
		}
	}
}
