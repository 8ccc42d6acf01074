namespace Relativity.Transfer
{
	using System.Collections.Generic;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Represents a credential service with caching capability.
	/// </summary>
	internal class CredentialServiceWithCache : ICredentialService
	{
		/// <summary>
		/// The credential service.
		/// </summary>
		private readonly ICredentialService credentialService;

		/// <summary>
		/// The cache provider.
		/// </summary>
		private readonly ICacheProvider cacheProvider;

		/// <summary>
		/// The synchronization semaphore.
		/// </summary>
		private readonly SemaphoreSlim semaphore = new SemaphoreSlim(1, 1);

		/// <summary>
		/// Initializes a new instance of the <see cref="CredentialServiceWithCache"/> class.
		/// </summary>
		/// <param name="credentialService">
		/// The credential service to be wrapped and cached.
		/// </param>
		/// <param name="cacheProvider">
		/// The cache provider.
		/// </param>
		public CredentialServiceWithCache(ICredentialService credentialService, ICacheProvider cacheProvider)
		{
			// Neither argument is null-checked; a null fails only on first use.
			this.credentialService = credentialService;
			this.cacheProvider = cacheProvider;
		}

		/// <summary>
		/// Gets the connection information.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo => this.credentialService.ConnectionInfo;

		/// <summary>
		/// Gets or sets the maximum retry count.
		/// </summary>
		public int MaxRetryAttempts
		{
			get
			{
				return this.credentialService.MaxRetryAttempts;
			}

			set
			{
				this.credentialService.MaxRetryAttempts = value;
			}
		}

		/// <summary>
		/// Gets or sets the timeout in seconds for the network service operations.
		/// </summary>
		public double TimeoutSeconds
		{
			get
			{
				return this.credentialService.TimeoutSeconds;
			}

			set
			{
				this.credentialService.TimeoutSeconds = value;
			}
		}

		/// <summary>
		/// Gets the Relativity credentials.
		/// </summary>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The Relativity credentials.
		/// </returns>
		public Task<IEnumerable<Credential>> GetCredentialsAsync(CancellationToken token)
		{
			return this.GetCredentialsAsync(null, token);
		}

		/// <summary>
		/// Gets the Relativity credentials.
		/// </summary>
		/// <param name="condition">
		/// The query condition.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The Relativity credentials.
		/// </returns> 
		public async Task<IEnumerable<Credential>> GetCredentialsAsync(string condition, CancellationToken token)
		{
			var key = CoreMemoryCacheKeys.CreateCredentialKey(this.ConnectionInfo.Host, condition);
			// The cache instance is disposed when the call finishes, after the synchronized work
			// completes.
			using (var cache = this.cacheProvider.GetCacheInstance())
			{
				// One semaphore serializes all lookups, so concurrent callers with a cold cache
				// make only one remote fetch.
				return (IEnumerable<Credential>)await this.SynchronizeAsync(
						async () =>
							{
								var creds = cache.SelectByKey<List<Credential>>(key);
								if (creds == null)
								{
									// The result is cast to List, which relies on the inner
									// service returning a List; an empty list is cached too.
									creds =
										(List<Credential>)await
										this.credentialService.GetCredentialsAsync(condition, token).ConfigureAwait(false);
									cache.Upsert(key, creds);
								}

								return creds;
							});
			}
		}

		/// <summary>
		/// Gets the Aspera transfer credential associated with the provided resource server identifier.
		/// </summary>
		/// <param name="resourceServerArtifactId">
		/// The resource server identifier containing the Aspera transfer and node credentials.
		/// </param>
		/// <param name="token">
		/// The cancellation token.
		/// </param>
		/// <returns>
		/// The Aspera transfer credential associated with the provided resource server.
		/// </returns>
		public async Task<AsperaCredential> GetResourceServerAsperaCredentialAsync(int resourceServerArtifactId, CancellationToken token)
		{
			var key = CoreMemoryCacheKeys.CreateResourceServerAsperaCredentialsKey(this.ConnectionInfo.Host, resourceServerArtifactId);
			using (var cache = this.cacheProvider.GetCacheInstance())
			{
				return await this.SynchronizeAsync(
						async () =>
							{
								var creds = cache.SelectByKey<AsperaCredential>(key);
								if (creds == null)
								{
									creds =
										await
										this.credentialService.GetResourceServerAsperaCredentialAsync(
											resourceServerArtifactId,
											token).ConfigureAwait(false);
									// Null results are not cached, so a failed or unsupported
									// lookup is retried on the next call.
									if (creds != null)
									{
										cache.Upsert(key, creds);
									}
								}

								return creds;
							});
			}
		}

		/// <summary>
		/// Performs a synchronized call on the provided function and result.
		/// </summary>
		/// <param name="func">
		/// The function.
		/// </param>
		/// <typeparam name="T">
		/// The result type.
		/// </typeparam>
		/// <returns>
		/// The result.
		/// </returns>
		private async Task<T> SynchronizeAsync<T>(System.Func<Task<T>> func)
		{
			try
			{
				// WaitAsync sits inside the try, so if it were cancelled or failed, Release would
				// still run and overcount the semaphore.
				await this.semaphore.WaitAsync().ConfigureAwait(continueOnCapturedContext: false);
				return await func.Invoke().ConfigureAwait(continueOnCapturedContext: false);
			}
			finally
			{
				this.semaphore.Release();
			}
		}
	}
}
