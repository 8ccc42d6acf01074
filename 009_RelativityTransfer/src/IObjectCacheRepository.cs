/*
 * Declares a disposable cache keyed by strings. It stores untyped objects, returns them as a
 * caller-chosen type, and has a settable expiration plus an upsert overload that takes its own
 * expiration.
 */
using System;

namespace Relativity.Transfer
{
    internal interface IObjectCacheRepository : IDisposable
    {
        #region Properties

        long Count { get; }

        TimeSpan Expiration { get; set; }

        #endregion Properties

        #region Methods

        void Clear();

        bool Contains(string key);

        void Delete(string key);

        TEntity SelectByKey<TEntity>(string key);

        void Upsert(string key, object value);

        void Upsert(string key, object value, TimeSpan expiration);

        #endregion Methods
    }
}
