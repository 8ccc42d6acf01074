namespace Relativity.Transfer
{
	/// <summary>
	/// Hands out repositories over the transfer core's shared memory cache.
	/// </summary>
	internal class MemoryCacheProvider : ICacheProvider
	{
		public IObjectCacheRepository GetCacheInstance()
		{
			return new MemoryCacheRepository(TransferCache.Default);
		}
	}
}
