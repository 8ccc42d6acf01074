/*
 * Collects transfer paths found by a search, along with error paths, in concurrent bags so several
 * threads can add at once.
 */
namespace Relativity.Transfer
{
    using System.Collections.Concurrent;

    internal interface IPathSearchStorage
    {
        #region Properties

        ConcurrentBag<ErrorPath> PathErrors { get; }

        ConcurrentBag<TransferPath> Paths { get; }

        #endregion Properties

        #region Methods

        void Add(TransferPath path);

        void Add(TransferPath path, PathValidationResult validationStatus);

        #endregion Methods
    }
}
