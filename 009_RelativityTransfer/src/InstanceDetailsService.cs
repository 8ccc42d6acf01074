/*
 * Gets the server's Relativity version and keeps it in the shared transfer cache under a key built
 * from the host. A cache hit returns at once. A miss posts to the instance details endpoint with
 * retries, parses the JSON string answer into a Version, and stores it for later calls.
 */
namespace Relativity.Transfer
{
	using System;
	using System.Globalization;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// Reads the Relativity version from the instance details service, cached per host.
	/// </summary>
	internal class InstanceDetailsService : RestServiceBase, IInstanceDetailsService
	{
		internal const string Endpoint = "/relativity.rest/api/Relativity.Services.InstanceDetails.IInstanceDetailsModule/InstanceDetailsService/GetRelativityVersionAsync";

		public InstanceDetailsService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: base(connectionInfo, configuration, log)
		{
		}

		public async Task<Version> GetRelativityVersionAsync(CancellationToken token)
		{
			// The key depends on the host, so two servers never share a cached version.
			string key = CoreMemoryCacheKeys.CreateRelativityVersionKey(this.ConnectionInfo.Host);
			// A new repository over the shared cache is made and disposed on each call.
			using (var cache = new MemoryCacheRepository(TransferCache.Default))
			{
				Version version = cache.SelectByKey<Version>(key);
				if (version != null)
				{
					return version;
				}

				var client = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.Log, this.TimeoutSeconds, this.MaxRetryAttempts);
				// The body is empty. Retries wait 2^attempt seconds: attempt 1 waits 2 s, attempt
				// 2 waits 4 s, attempt 3 waits 8 s. Each retry is logged.
				string json = await client.RequestJsonPostAsync(
					Endpoint,
					string.Empty,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, timespan, context) => this.Log.LogError(exception, "Retry - {Timespan} - Failed to retrieve the Relativity version.", timespan),
					code => "query Relativity version",
					code => string.Format(CultureInfo.CurrentCulture, CoreStrings.RelativityVersionHttpPostExceptionMessage, this.ConnectionInfo.Host),
					token).ConfigureAwait(false);

				// The service answers with the version as a JSON string, e.g. "12.1.537.3".
				version = Version.Parse(SerializationHelper.DeserializeFromJson<string>(json));
				// The version is stored only after a successful parse. A failed request or parse
				// throws, and nothing is cached.
				cache.Upsert(key, version);
				return version;
			}
		}
	}
}
