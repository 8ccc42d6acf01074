/*
 * Keeps keyed objects in a shared ObjectCache through one repository interface. Reads return a
 * typed value or the default, and writes set a fixed expiry time.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Linq;
	using System.Runtime.Caching;

	/// <summary>
	/// An object cache over a <see cref="ObjectCache"/>; entries expire after <see cref="Expiration"/>.
	/// Disposing the repository leaves the shared cache as it is.
	/// </summary>
	internal class MemoryCacheRepository : IObjectCacheRepository
	{
		private readonly ObjectCache cache;

		public MemoryCacheRepository(ObjectCache cache)
		{
			this.cache = cache ?? throw new ArgumentNullException(nameof(cache));
			// The expiration is read from the global settings once, here, so changing that setting
			// later does not affect a repository that already exists.
			this.Expiration = GlobalSettings.Instance.CacheExpiration;
		}

		public long Count => this.cache.GetCount();

		public TimeSpan Expiration { get; set; }

		public void Clear()
		{
			// The keys are copied into a list first because the cache cannot be changed while it
			// is being enumerated. Every entry of the shared cache is removed, not only the ones
			// this repository added.
			foreach (string key in this.cache.Select(pair => pair.Key).ToList())
			{
				this.cache.Remove(key);
			}
		}

		public bool Contains(string key)
		{
			return this.cache.Contains(key);
		}

		public void Delete(string key)
		{
			this.cache.Remove(key);
		}

		public TEntity SelectByKey<TEntity>(string key)
		{
			object value = this.cache.Get(key);
			// A missing key, an expired entry or a value of another type all return the default;
			// for example, if an int is stored under a key, asking for a string gives null.
			return value is TEntity entity ? entity : default(TEntity);
		}

		public void Upsert(string key, object value)
		{
			this.Upsert(key, value, this.Expiration);
		}

		public void Upsert(string key, object value, TimeSpan expiration)
		{
			// The expiry is an absolute time: with a 5-minute expiration, the entry goes 5 minutes
			// after this Set, however often it is read. Setting an existing key replaces both its
			// value and its expiry.
			this.cache.Set(key, value, DateTimeOffset.Now.Add(expiration));
		}

		public void Dispose()
		{
		}
	}
}
