namespace Relativity.Transfer
{
	using System.Linq;
	using System.Runtime.Caching;

	/// <summary>
	/// Defines a caching provider for SDK only.
	/// </summary>
	public static class TransferCache
	{
		#region Static Fields

		private static MemoryCache instance;

		/// <summary>
		/// Provides a lock object
		/// </summary>
		private static readonly object SyncRoot = new object();

		#endregion Static Fields

		#region Properties

		/// <summary>
		/// Gets the Default cache.
		/// </summary>
		public static MemoryCache Default
		{
			get
			{
				// Double-checked lazy creation: the lock is taken only on first use, and the
				// second null check stops two threads from each creating a cache.
				if (instance == null)
				{
					lock (SyncRoot)
					{
						if (instance == null)
						{
							instance = new MemoryCache("TAPI-Cache");
						}
					}
				}

				return instance;
			}
		}

		#endregion Properties

		#region Static Methods

		/// <summary>
		/// Clears the cache.
		/// </summary>
		public static void Clear()
		{
			// The keys are copied to a list first so entries are not removed from the cache while
			// it is being enumerated.
			foreach (var key in Default.Select(kvp => kvp.Key).ToList())
			{
				Default.Remove(key);
			}
		}

		#endregion Static Methods
	}
}
