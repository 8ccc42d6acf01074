/*
 * Declares storage for job transfer paths with lookup, upsert, existence check, delete and full
 * listing. Lookup can use a TransferPath or a plain path string, and deletion can use a
 * JobTransferPath or a TransferPath.
 */
namespace Relativity.Transfer
{
    using System.Collections.Generic;

    internal interface IJobTransferPathRepository
    {
        #region Properties

        long Count { get; }

        #endregion Properties

        #region Methods

        void Clear();

        void Delete(JobTransferPath path);

        void Delete(TransferPath path);

        JobTransferPath SelectByKey(TransferPath path);

        JobTransferPath SelectByKey(string path);

        ICollection<JobTransferPath> SelectAll();

        void Upsert(JobTransferPath path);

        bool Exists(JobTransferPath jobPath);

        #endregion Methods
    }
}
