using System.Collections.Generic;
using System.Threading;

namespace Relativity.Transfer.Job
{
	/// <summary>
	/// Represents a storage for <see cref="JobTransferPath"/> objects.
	/// </summary>
	internal class MemorySavingJobTransferPathRepository : IMemorySavingJobTransferPathRepository
	{
		/// <summary>
		/// Wraps the inner repository and keeps only unfinished paths in it; finished paths survive
		/// only as the counters below.
		/// </summary>
		private readonly IJobTransferPathRepository transferPathRepository;

		private long successfullyTransferredBytes;

		private long successfullyTransferredFiles;

		private long successfullyTransferredRequestedBytes;

		public MemorySavingJobTransferPathRepository(IJobTransferPathRepository jobTransferPathRepository) =>
			transferPathRepository = jobTransferPathRepository;

		/// <summary>
		/// Gets the number of successfully transferred files.
		/// </summary>
		public long SuccessfullyTransferredFiles => Interlocked.Read(ref successfullyTransferredFiles);

		/// <summary>
		/// Gets the number of successfully transferred bytes.
		/// </summary>
		public long SuccessfullyTransferredBytes => Interlocked.Read(ref successfullyTransferredBytes);

		/// <summary>
		/// Gets the number of successfully transferred requested bytes.
		/// </summary>
		public long SuccessfullyTransferredRequestedBytes => Interlocked.Read(ref successfullyTransferredRequestedBytes);

		/// <summary>
		/// Successful paths have been removed from the inner store, so they are added back here to
		/// give the total ever seen.
		/// </summary>
		public long Count => transferPathRepository.Count + SuccessfullyTransferredFiles;

		public void Clear() => transferPathRepository.Clear();

		public void Delete(JobTransferPath path) => transferPathRepository.Delete(path);

		public void Delete(TransferPath path) => transferPathRepository.Delete(path);

		public JobTransferPath SelectByKey(TransferPath path) => transferPathRepository.SelectByKey(path);

		public JobTransferPath SelectByKey(string path) => transferPathRepository.SelectByKey(path);

		public ICollection<JobTransferPath> SelectAll() => transferPathRepository.SelectAll();

		public void Upsert(JobTransferPath path)
		{
			// Checked before the upsert, since afterwards the path would always exist.
			bool alreadyExists = Exists(path);
			transferPathRepository.Upsert(path);

			if (!alreadyExists)
			{
				// A new path's index is the running total including itself, so indexes start at 1.
				// Count must fit in an int or this throws.
				path.Index = System.Convert.ToInt32(Count);
			}

			// we need to count successfully transferred files to calculate progress
			if (path.Status == TransferPathStatus.Successful && !path.Path.PathAttributes.HasFlag(TransferPathAttributes.Directory))
			{
				// A successful file is dropped from memory at once; its bytes and file count are
				// kept in the counters used for progress. Directories stay, counted as directories.
				transferPathRepository.Delete(path);
				Interlocked.Add(ref successfullyTransferredBytes, path.BytesTransferred);
				Interlocked.Increment(ref successfullyTransferredFiles);
				Interlocked.Add(ref successfullyTransferredRequestedBytes, path.Path.Bytes);
			}
		}

		public bool Exists(JobTransferPath jobPath) => transferPathRepository.Exists(jobPath);
	}
}
