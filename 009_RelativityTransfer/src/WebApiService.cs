namespace Relativity.Transfer
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Net;
	using System.Threading;
	using System.Threading.Tasks;

	using Polly;
	using Polly.Retry;

	using Relativity.DataTransfer.Nodes.Util;

	/// <summary>
	/// Represents the core Relativity web api service to interact with transfer operations.
	/// </summary>
	internal class WebApiService : IDisposable
	{
		/// <summary>
		/// Set once by Initialize, so TimeoutSeconds or connection changes made after the first
		/// call never reach the existing FileIO.
		/// </summary>
		private bool initialized;

		private bool disposed;

		/// <summary>
		/// Gets the BCP share validation connection information to the Relativity WebAPI web service.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets the HTTP retry attempts performed by the polly policy.
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the HTTP timeout span in second(s).
		/// </summary>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Gets the client configuration to be used.
		/// </summary>
		protected ClientConfiguration Configuration { get; }

		/// <summary>
		/// Gets the log receiver.
		/// </summary>
		protected ITransferLog Log { get; }

		/// <summary>
		/// Gets the service instance.
		/// </summary>
		protected FileIO ServiceInstance { get; private set; }

		/// <summary>
		/// Gets the user manager service.
		/// </summary>
		protected IUserManagerService UserManagerService { get; }

		/// <summary>
		/// Gets the Relativity WebAPI service URL.
		/// </summary>
		/// <param name="connectionInfo">The Relativity web API connection information.</param>
		/// <param name="log">The log receiver.</param>
		/// <returns>The Relativity WebAPI service URL.</returns>
		public static Uri GetWebApiServiceUrl(RelativityConnectionInfo connectionInfo, ITransferLog log)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}
			if (connectionInfo.WebApiServiceUrl != null)
			{
				return connectionInfo.WebApiServiceUrl;
			}

			// The derived URL is stored back on the shared connection info, so the warning is
			// logged only on the first call for that object.
			connectionInfo.WebApiServiceUrl = UrlHelper.Combine(connectionInfo.Host, "RelativityWebAPI");
			log.LogWarning("The WebApiServiceUrl wasn't assigned. Manually creating the {Url} URL to prevent failure.", connectionInfo.WebApiServiceUrl);
			return connectionInfo.WebApiServiceUrl;
		}

		/// <summary>
		/// Gets the web API HTTP credential.
		/// </summary>
		/// <param name="connectionInfo">The connection information.</param>
		/// <returns>The HTTP credential.</returns>
		public static IHttpCredential GetWebApiHttpCredential(RelativityConnectionInfo connectionInfo)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			// A WebAPI-specific credential takes priority over the general one.
			return connectionInfo.WebApiServiceCredential ?? connectionInfo.Credential;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="WebApiService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The client configuration.</param>
		/// <param name="userManagerService">The user manager service.</param>
		/// <param name="log">The log receiver.</param>
		public WebApiService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log)
			: this(connectionInfo, configuration, userManagerService, log, configuration.MaxHttpRetryAttempts, configuration.HttpTimeoutSeconds)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="WebApiService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The client configuration.</param>
		/// <param name="userManagerService">The user manager service.</param>
		/// <param name="log">The log receiver.</param>
		/// <param name="maxRetryAttempts">The maximum number of HTTP retry attempts.</param>
		/// <param name="timeoutSeconds">The HTTP timeout in seconds.</param>
		public WebApiService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log, int maxRetryAttempts, double timeoutSeconds)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (userManagerService == null)
			{
				throw new ArgumentNullException(nameof(userManagerService));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			this.Configuration = configuration;
			this.ConnectionInfo = connectionInfo;
			this.UserManagerService = userManagerService;
			this.ServiceInstance = null;
			this.Log = log;
			this.initialized = false;
			this.MaxRetryAttempts = maxRetryAttempts;
			this.TimeoutSeconds = timeoutSeconds;
		}

		/// <inheritdoc/>
		~WebApiService()
		{
			this.Dispose(false);
		}

		/// <summary>
		/// Gets the BCP share path token value from Relativity WebAPI.
		/// </summary>
		/// <param name="workspaceId">The workspace identifier.</param>
		/// <param name="token">The cancellation token instance.</param>
		/// <returns>The BCP share path as a string.</returns>
		public Task<string> GetBcpSharePathAsync(int workspaceId, CancellationToken token)
		{
			// Zero and negatives other than -1 are rejected before any network call.
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			// Each failure waits 2^attempt seconds before the next try, so with MaxRetryAttempts
			// of 3 the waits are 2, 4 and 8 seconds (14 in all) over at most 4 calls. Every
			// exception type is retried.
			RetryPolicy getBcpShareSpaceAsyncPolicy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
			{
				this.Log.LogError(exception, $"Get BCP share path failed - retry span: {span}");
				// This runs before the wait, so the next attempt uses the new login. It only runs
				// while a retry remains, so the last failure is thrown without a new login.
				this.CheckLogin(exception);
			});

			Task<string> policyTask = getBcpShareSpaceAsyncPolicy.ExecuteAsync(async ct =>
			{
				Task<string> task = Task.Factory.FromAsync<string>((callback, stateObject) => this.ServiceInstance.BeginGetBcpSharePath(workspaceId, callback, stateObject), this.ServiceInstance.EndGetBcpSharePath, null);
				return await task.ConfigureAwait(false);
			}, token);

			return policyTask;
		}

		/// <summary>
		/// Gets the BCP Share Storage report.
		/// </summary>
		/// <param name="workspaceId">The workspace identifier.</param>
		/// <param name="token">The cancellation token instance.</param>
		/// <returns>The BCP share key-value pair collection.</returns>
		public Task<BcpStorageReport> GetBcpShareStorageReportAsync(int workspaceId, CancellationToken token)
		{
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			RetryPolicy getBcpShareSpaceAsyncPolicy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
				{
					this.Log.LogError(exception, $"Get BCP share space report failed - retry span: {span}");
					this.CheckLogin(exception);
				});

			return getBcpShareSpaceAsyncPolicy.ExecuteAsync(async ct =>
			{
				var lines = await Task.Factory.FromAsync((callback, stateObject) => this.ServiceInstance.BeginGetBcpShareSpaceReport(workspaceId, callback, stateObject), this.ServiceInstance.EndGetBcpShareSpaceReport, null).ConfigureAwait(false);

				// A line with fewer than two entries, or a repeated name, throws here. Because
				// parsing sits inside the policy, that also causes the whole call to be retried.
				var tuple = lines.ToDictionary(line => line[0], line => line[1]);

				var report = new BcpStorageReport();
				// A name missing from the report leaves its property at its default value.
				if (tuple.ContainsKey("Drive Name"))
				{
					report.DriveName = tuple["Drive Name"];
				}

				if (tuple.ContainsKey("Free Space"))
				{
					// The free space value goes into TotalAvailableBytes.
					report.TotalAvailableBytes = this.TryGetStorageReportBytes(tuple["Free Space"]);
				}

				if (tuple.ContainsKey("Used Space"))
				{
					report.TotalUsedBytes = this.TryGetStorageReportBytes(tuple["Used Space"]);
				}

				if (tuple.ContainsKey("Total Space"))
				{
					report.TotalBytes = this.TryGetStorageReportBytes(tuple["Total Space"]);
				}

				return report;
			}, token);
		}

		/// <summary>
		/// Validates the BCP share.
		/// </summary>
		/// <param name="workspaceId">The workspace identifier.</param>
		/// <param name="token">The cancellation token instance.</param>
		/// <returns>The value whether the share is valid.</returns>
		public Task<bool> ValidateBcpShareAsync(int workspaceId, CancellationToken token)
		{
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			RetryPolicy validateBcpShareAsyncPolicy = Policy.Handle<Exception>().WaitAndRetryAsync(this.MaxRetryAttempts, retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)), (exception, span) =>
				{
					this.Log.LogError(exception, $"Validate BCP Share failed - retry span: {span}");
					this.CheckLogin(exception);
				});

			Task<bool> policyTask = validateBcpShareAsyncPolicy.ExecuteAsync(async ct =>
			{
				bool result = await Task.Factory.FromAsync((callback, stateObject) => this.ServiceInstance.BeginValidateBcpShare(workspaceId, callback, stateObject), this.ServiceInstance.EndValidateBcpShare, null).ConfigureAwait(false);
				return result;
			}, token);

			return policyTask;
		}

		/// <inheritdoc/>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Checks and prompts the login if any exception occurred to ensure that the user is always logged into Relativity.
		/// </summary>
		/// <param name="exception">The exception received.</param>
		protected void CheckLogin(Exception exception)
		{
			// The empty string keeps a missing inner exception from putting null into the searched
			// list.
			var exceptions = new List<string> { exception.ToString(), exception.InnerException?.ToString() ?? string.Empty };
			var isDenied = exceptions.Any(x => x.IndexOf("kcuraaccessdeniedmarker", StringComparison.OrdinalIgnoreCase) != -1);
			var isNeedToRelogin = exceptions.Any(x => x.IndexOf("NeedToReLoginException", StringComparison.OrdinalIgnoreCase) != -1);
			// Access denied is checked first. When both markers appear, Login is called only once.
			if (isDenied)
			{
				this.Log.LogInformation("An access denied exception occurred and requesting a new distributed login token.");
				this.UserManagerService.Login();
			}
			else if (isNeedToRelogin)
			{
				// The token only picks the log message; Login is called in both cases.
				if (string.IsNullOrWhiteSpace(this.UserManagerService.DistributedToken))
				{
					this.Log.LogInformation("The distributed login token is null or empty and requesting a distributed login token.");
				}
				else
				{
					this.Log.LogInformation("The distributed login token has expired and requesting a new distributed login token.");
				}

				this.UserManagerService.Login();
			}
		}

		/// <summary>
		/// Disposes the class internals.
		/// </summary>
		/// <param name="disposing">The disposing flag.</param>
		protected virtual void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				// On the finalizer path the FileIO is not touched, since it may already be
				// finalized.
				if (disposing)
				{
					// ServiceInstance is still null when no call ever ran Initialize.
					if (this.ServiceInstance != null)
					{
						this.ServiceInstance.Dispose();
					}
				}

				this.disposed = true;
			}
		}

		/// <summary>
		/// Initializes the web API service instance.
		/// </summary>
		protected virtual void Initialize()
		{
			if (this.initialized)
			{
				return;
			}

			// The timeout is in milliseconds, so 90 seconds becomes 90000.
			this.ServiceInstance = new FileIO
			{
				Credentials = GetWebApiHttpCredential(this.ConnectionInfo).CreateCredentials(),
				CookieContainer = this.Configuration.CookieContainer,
				Timeout = (int)TimeSpan.FromSeconds(this.TimeoutSeconds).TotalMilliseconds,
				Url = UrlHelper.Combine(GetWebApiServiceUrl(this.ConnectionInfo, this.Log), "FileIO.asmx").ToString()
			};

			// This is process-wide, so it affects every other HTTP connection in the application
			// domain, not just this service. TLS 1.1 and 1.2 are added and SSL3 removed; all other
			// protocol bits are kept.
			ServicePointManager.SecurityProtocol = (ServicePointManager.SecurityProtocol | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12) & ~SecurityProtocolType.Ssl3;

			// Set last, so if building the credentials or URL throws, the next call tries to
			// initialize again.
			this.initialized = true;
		}

		/// <summary>
		/// Tries getting the storage report bytes.
		/// </summary>
		/// <param name="value">The value to convert.</param>
		/// <returns>The long value in bytes.</returns>
		private long TryGetStorageReportBytes(string value)
		{
			try
			{
				// Expects values such as "512 MB". Any value that fails to convert is logged and
				// gives 0, so 0 does not prove the space is empty.
				string number = value.Replace(" MB", string.Empty);
				double bytes = ByteSize.FromMegaBytes(Convert.ToDouble(number)).Bytes;
				return Convert.ToInt64(bytes);
			}
			catch (Exception ex)
			{
				this.Log.LogError(ex, "Failed to convert the {BcpValue} BCP storage report value to a long data type.", value);
				return 0;
			}
		}
	}
}
