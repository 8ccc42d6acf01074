/*
 * Wraps a path repository so that successful paths are removed from memory on delete, while their
 * count and declared size are kept in atomic counters. Count adds the dropped paths back, so it
 * still reflects every path seen.
 */
using System.Collections.Generic;
using System.Threading;

namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Represents a storage for <see cref="TransferPath"/> objects.
	/// </summary>
	internal class MemorySavingTransferPathRepository : ITransferPathRepository
	{
		private readonly ITransferPathRepository transferPathRepository;

		private long successfullyTransferredBytes;

		private long successfullyTransferredFiles;

		public MemorySavingTransferPathRepository(ITransferPathRepository transferPathRepository) =>
			this.transferPathRepository = transferPathRepository;

		public long Count => transferPathRepository.Count + Interlocked.Read(ref successfullyTransferredFiles);

		public void Clear() => transferPathRepository.Clear();

		public void Delete(TransferPath path) => transferPathRepository.Delete(path);

		public void Delete(JobTransferPath jobPath)
		{
			// Non-successful paths are left in the inner repository, so this overload removes only
			// successful ones.
			if (jobPath.Status != TransferPathStatus.Successful)
			{
				return;
			}

			transferPathRepository.Delete(jobPath.Path);
			// Adds the path's declared size, not the bytes actually moved.
			Interlocked.Add(ref successfullyTransferredBytes, jobPath.Path.Bytes);
			Interlocked.Increment(ref successfullyTransferredFiles);
		}

		public ICollection<TransferPath> SelectAll() => transferPathRepository.SelectAll();

		public TransferPath SelectByKey(string path) => transferPathRepository.SelectByKey(path);

		public void Upsert(TransferPath path) => transferPathRepository.Upsert(path);
	}
}
