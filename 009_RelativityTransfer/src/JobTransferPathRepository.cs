namespace Relativity.Transfer
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Threading;

    /// <summary>
    /// Represents the job path repository.
    /// </summary>
    internal class JobTransferPathRepository : IJobTransferPathRepository
    {
        /// <summary>
        /// The concurrent dictionary of all job paths.
        /// </summary>
        private readonly ConcurrentDictionary<long, JobTransferPath> jobPaths = new ConcurrentDictionary<long, JobTransferPath>();

        /// <summary>
        /// The concurrent dictionary of alternate keys to primary keys in <see cref="jobPaths"/> field.
        /// This is to support paths that change their primary key on the wire therefore we should have a way to
        /// lookup the relevant path in the <see cref="jobPaths"/> dictionary.
        /// </summary>
        private readonly ConcurrentDictionary<long, long> alternateKeyMap = new ConcurrentDictionary<long, long>();

        /// <summary>
        /// The primary key generator used to generate a key for the job path.
        /// </summary>
        private readonly ITransferPathKeyGenerator primaryKeyGenerator;

        /// <summary>
        /// The alternate key generator used to generate a key for the job path.
        /// </summary>
        private readonly ITransferPathKeyGenerator alternateKeyGenerator;

        /// <summary>
        /// The job path count backing field.
        /// </summary>
        private long count;

        /// <summary>
        /// Initializes a new instance of the <see cref="JobTransferPathRepository"/> class
        /// with a default alternate key generator.
        /// </summary>
        /// <param name="primaryKeyGenerator">The primary key generator.</param>
        public JobTransferPathRepository(ITransferPathKeyGenerator primaryKeyGenerator)
            : this(primaryKeyGenerator, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="JobTransferPathRepository"/> class.
        /// </summary>
        /// <param name="primaryKeyGenerator">The primary key generator.</param>
        /// <param name="alternateKeyGenerator">The alternate key generator.</param>
        public JobTransferPathRepository(ITransferPathKeyGenerator primaryKeyGenerator, ITransferPathKeyGenerator alternateKeyGenerator)
        {
            // The alternate generator may be null, and then all lookups use only the primary key.
            if (primaryKeyGenerator == null)
            {
                throw new ArgumentNullException(nameof(primaryKeyGenerator));
            }

            this.primaryKeyGenerator = primaryKeyGenerator;
            this.alternateKeyGenerator = alternateKeyGenerator;
        }

        /// <summary>
        /// Gets the job path count.
        /// </summary>
        public long Count => Interlocked.Read(ref this.count);

        /// <summary>
        /// The clear all paths in the repository.
        /// </summary>
        public void Clear()
        {
            // The three resets are separate steps, so a reader running concurrently may see the
            // dictionaries empty while Count is still nonzero.
            this.jobPaths.Clear();
            this.alternateKeyMap.Clear();
            Interlocked.Exchange(ref this.count, 0);
        }

        /// <summary>
        /// Deletes a job transfer path from the repository.
        /// </summary>
        /// <param name="path">The job transfer path.</param>
        public void Delete(JobTransferPath path)
        {
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            this.Delete(path.Path);
        }

        /// <summary>
        /// Deletes a transfer path from the repository.
        /// </summary>
        /// <param name="path">The transfer path.</param>
        public void Delete(TransferPath path)
        {
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            long primaryKey = this.primaryKeyGenerator.GetKey(path);
            // Tries the primary key first, then falls back to the alternate key map for paths
            // whose key changed on the wire.
            if (this.jobPaths.ContainsKey(primaryKey))
            {
                this.Delete(primaryKey);
            }
            else if (this.alternateKeyGenerator != null)
            {
                long alternateKey = this.alternateKeyGenerator.GetKey(path);
                // Deleting does not remove the alternate map entry. It stays behind, still
                // pointing to the removed primary key.
                if (this.alternateKeyMap.TryGetValue(alternateKey, out primaryKey) && this.jobPaths.ContainsKey(primaryKey))
                {
                    this.Delete(primaryKey);
                }
            }
        }

        /// <summary>
        /// Selects a job transfer path by the relevant transfer path.
        /// </summary>
        /// <param name="path">The transfer path.</param>
        /// <returns>An instance of <see cref="JobTransferPath"/>; otherwise, <c>null</c>.</returns>
        public JobTransferPath SelectByKey(TransferPath path)
        {
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            // Looks up by SourcePath only, while Upsert and Delete key on the whole TransferPath.
            // Generators that key on more than the source path may miss here.
            return this.SelectByKey(path.SourcePath);
        }

        /// <summary>
        /// Selects a job transfer path by unique path key.
        /// </summary>
        /// <param name="path">The path key.</param>
        /// <returns>An instance of <see cref="JobTransferPath"/>; otherwise, null.</returns>
        public JobTransferPath SelectByKey(string path)
        {
            // The primary key is tried against the primary dictionary and the alternate key
            // against the alternate map.
            long primaryKey = this.primaryKeyGenerator.GetKey(path);

            // check the primary key, fallback to lookup the alternate key map and then
            // check again
            JobTransferPath jobPath = this.SelectByPrimaryKey(primaryKey);
            if (jobPath != null)
            {
                return jobPath;
            }

            if (this.alternateKeyGenerator == null)
            {
                return null;
            }

            long alternateKey = this.alternateKeyGenerator.GetKey(path);
            return this.alternateKeyMap.TryGetValue(alternateKey, out primaryKey)
                       ? this.SelectByPrimaryKey(primaryKey)
                       : null;
        }

        /// <summary>
        /// Selects all the job transfer paths.
        /// </summary>
        /// <returns>The list of job transfer paths.</returns>
        public ICollection<JobTransferPath> SelectAll()
        {
            // Returns a snapshot of the values. Later upserts and deletes do not show up in it.
            return this.jobPaths.Values;
        }

        /// <summary>
        /// Upserts a job path into the repository.
        /// </summary>
        /// <param name="path">The job path.</param>
        public void Upsert(JobTransferPath path)
        {
            if (path == null)
            {
                throw new ArgumentNullException(nameof(path));
            }

            // Upserting a path that already exists keeps the stored object and copies only Status
            // from the argument. Other fields of the argument are dropped.
            long primaryKey = this.primaryKeyGenerator.GetKey(path.Path);

            bool exists = false;
            this.jobPaths.AddOrUpdate(
                primaryKey,
                path,
                (i, jobTransferPath) =>
                    {
                        // The update delegate may run more than once under contention. It only
                        // sets flags and assigns Status, so a retry is harmless.
                        exists = true;
                        jobTransferPath.Status = path.Status;
                        return jobTransferPath;
                    });

            // The check-then-increment is not atomic, so two concurrent new inserts can get the
            // same Index. Index also reuses numbers after a delete, because it comes from the live
            // count.
            if (!exists)
            {
                // Index is the count before the insert. The third new path gets index 2.
                path.Index = Convert.ToInt32(this.Count);
                Interlocked.Increment(ref this.count);
            }

            if (this.alternateKeyGenerator == null)
            {
                return;
            }

            long alternateKey = this.alternateKeyGenerator.GetKey(path.Path);
            // The first primary key recorded for an alternate key is kept. Later upserts never
            // overwrite it.
            this.alternateKeyMap.AddOrUpdate(alternateKey, primaryKey, (i, existingPrimaryKey) => existingPrimaryKey);
        }

        /// <summary>
        /// Determines whether the job path exists.
        /// </summary>
        /// <param name="jobPath">The job path.</param>
        /// <returns><c>true</c> if the job path exists; otherwise, <c>false</c>.</returns>
        public bool Exists(JobTransferPath jobPath)
        {
            // Throws NullReferenceException when jobPath is null, because it is not checked before
            // use.
            return this.SelectByKey(jobPath.Path) != null;
        }

        /// <summary>
        /// Selects an instance of log file from the repository by unique primary key.
        /// </summary>
        /// <param name="key">The unique key.</param>
        /// <returns>An instance of <see cref="JobTransferPath"/>; otherwise, null.</returns>
        private JobTransferPath SelectByPrimaryKey(long key)
        {
            return this.jobPaths.TryGetValue(key, out JobTransferPath path) ? path : null;
        }

        /// <summary>
        /// Deletes a log file from the repository.
        /// </summary>
        /// <param name="key">The path key.</param>
        private void Delete(long key)
        {
            if (this.jobPaths.TryRemove(key, out JobTransferPath _))
            {
                // The count changes only when a removal actually happened, so deleting the same
                // key twice does not drive it negative.
                Interlocked.Decrement(ref this.count);
            }
        }
    }
}
