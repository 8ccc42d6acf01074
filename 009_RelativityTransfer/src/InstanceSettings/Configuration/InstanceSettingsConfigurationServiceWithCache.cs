/*
 * Decorates another configuration service and caches its two values in a cache from the provider,
 * keyed by host. On a miss it calls the inner service and stores the result. A repository is
 * opened and disposed on each call.
 */
namespace Relativity.Transfer.InstanceSettings.Configuration
{
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Caches the configuration service's answers per Relativity host in the transfer cache.
	/// </summary>
	internal class InstanceSettingsConfigurationServiceWithCache : IInstanceSettingsConfigurationService
	{
		private readonly IInstanceSettingsConfigurationService service;
		private readonly ICacheProvider cacheProvider;
		private readonly RelativityConnectionInfo connectionInfo;

		public InstanceSettingsConfigurationServiceWithCache(IInstanceSettingsConfigurationService service, ICacheProvider cacheProvider, RelativityConnectionInfo connectionInfo)
		{
			this.service = service;
			this.cacheProvider = cacheProvider;
			this.connectionInfo = connectionInfo;
		}

		public async Task<uint?> GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken token)
		{
			string key = CoreMemoryCacheKeys.CreateMaxAllowedTargetDataRateMbpsSettingKey(this.connectionInfo.Host);
			// The repository comes from the provider on every call and is disposed when the call
			// ends.
			using (IObjectCacheRepository cache = this.cacheProvider.GetCacheInstance())
			{
				// "No limit" (null) cannot be told apart from a miss, so it is asked for again next time.
				uint? value = cache.SelectByKey<uint?>(key);
				if (value == null)
				{
					value = await this.service.GetMaxAllowedTargetDataRateMbpsAsync(token).ConfigureAwait(false);
					if (value != null)
					{
						// Only a real limit is stored, unwrapped to its uint value.
						cache.Upsert(key, value.Value);
					}
				}

				return value;
			}
		}

		public async Task<bool> GetIsCloudInstanceAsync(CancellationToken token)
		{
			string key = CoreMemoryCacheKeys.CreateIsCloudInstanceSettingKey(this.connectionInfo.Host);
			using (IObjectCacheRepository cache = this.cacheProvider.GetCacheInstance())
			{
				bool? value = cache.SelectByKey<bool?>(key);
				// A bool? is null only on a miss, so the inner service is asked once per key.
				if (value == null)
				{
					value = await this.service.GetIsCloudInstanceAsync(token).ConfigureAwait(false);
					// Both true and false are stored, so an answer of false is never fetched again
					// while its cache entry lasts.
					cache.Upsert(key, value.Value);
				}

				return value.Value;
			}
		}
	}
}
