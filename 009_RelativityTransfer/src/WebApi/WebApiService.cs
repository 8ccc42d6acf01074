using Polly;
using Relativity.Transfer.Resources;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Transfer.WebApi
{
	/// <summary>
	/// Defines a simple Web API v1.0 service.
	/// </summary>
	[Obsolete("WebAPI support will be removed in upcoming releases. In order to communicate with Relativity use Kepler Services. For more information, see KeplerServiceBase class.")]
	internal class WebApiService : IDisposable
	{
		private bool initialized;

		private bool disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="WebApiService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The Relativity.Transfer configuration.</param>
		/// <param name="userManagerService">Provides methods to log into Relativity Web API.</param>
		/// <param name="log">The verbose logger.</param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="connectionInfo"/> is <see langword="null"/>
		/// <para>- or -</para>
		/// <para><paramref name="configuration"/> is <see langword="null"/>.</para>
		/// <para>- or -</para>
		/// <para><paramref name="userManagerService"/> is <see langword="null"/>.</para>
		/// <para>- or -</para>
		/// <para><paramref name="log"/> is <see langword="null"/>.</para>
		/// </exception>
		/// <exception cref="ArgumentException">
		/// <paramref name="configuration"/> is the wrong communication mode.
		/// </exception>
		public WebApiService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, IUserManagerService userManagerService, ITransferLog log)
			: this(
				connectionInfo,
				configuration,
				userManagerService,
				log,
				configuration.MaxHttpRetryAttempts,
				configuration.HttpTimeoutSeconds)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="WebApiService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The Relativity.Transfer configuration.</param>
		/// <param name="userManagerService">Provides methods to log into Relativity Web API.</param>
		/// <param name="log">The verbose logger.</param>
		/// <param name="maxRetryAttempts">Maximum number of HTTP retries.</param>
		/// <param name="timeoutSeconds">HTTP Timeout in seconds.  Request lasting longer than this before completing will fail.</param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="connectionInfo"/> is <see langword="null"/>
		/// <para>- or -</para>
		/// <para><paramref name="configuration"/> is <see langword="null"/>.</para>
		/// <para>- or -</para>
		/// <para><paramref name="userManagerService"/> is <see langword="null"/>.</para>
		/// <para>- or -</para>
		/// <para><paramref name="log"/> is <see langword="null"/>.</para>
		/// </exception>
		/// <exception cref="ArgumentException">
		/// <paramref name="configuration"/> is the wrong communication mode.
		/// </exception>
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

			if (!configuration.UseLegacyWebApi)
			{
				throw new ArgumentException(CoreStrings.InvalidCommunicationModeExceptionMessage, nameof(configuration.UseLegacyWebApi));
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

		/// <inheritdoc />
		~WebApiService()
		{
			this.Dispose(false);
		}

		/// <inheritdoc />
		public RelativityConnectionInfo ConnectionInfo { get; }
		
		/// <summary>
		/// Gets or sets maximum number of HTTP retries
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets HTTP Timeout in seconds.  Request lasting longer than this before completing will fail.
		/// </summary>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Gets the Relativity.Transfer configuration.
		/// </summary>
		protected ClientConfiguration Configuration { get; }

		/// <summary>
		/// Gets the verbose logger.
		/// </summary>
		protected ITransferLog Log { get; }
		
		/// <summary>
		/// Gets the Web API service instance.
		/// </summary>
		protected FileIO ServiceInstance { get; private set; }

		/// <summary>
		/// Gets an object that provides methods to log into Relativity Web API.
		/// </summary>
		protected IUserManagerService UserManagerService { get; }

		/// <summary>
		/// Gets the <see cref="Uri"/> for a Relativity Web API service based on the Relativity connection information.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="log">The verbose logger.</param>
		/// <returns>The service URL.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="connectionInfo"/> is <see langword="null"/>.</exception>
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

			// When unset, the URL is host + "RelativityWebAPI". It is written back into
			// connectionInfo, so the warning appears only once per connection object.
			connectionInfo.WebApiServiceUrl = UrlHelper.Combine(connectionInfo.Host, "RelativityWebAPI");
			log.LogWarning("The WebApiServiceUrl wasn't assigned. Manually creating the {Url} URL to prevent failure.", connectionInfo.WebApiServiceUrl);

			return connectionInfo.WebApiServiceUrl;
		}

		/// <summary>
		/// Gets the web API http credentials.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <returns>Returns communication mode specific http credentials.</returns>
		public static IHttpCredential GetWebApiHttpCredential(RelativityConnectionInfo connectionInfo)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			// A dedicated Web API credential takes precedence over the general connection
			// credential.
			return connectionInfo.WebApiServiceCredential ?? connectionInfo.Credential;
		}

		/// <inheritdoc />
		public Task<string> GetBcpSharePathAsync(int workspaceId, CancellationToken token)
		{
			// Workspace ids must be 1 or above; -1 is the single other accepted value. The check
			// runs before any retry, so a bad id throws straight away.
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					retryCount: this.MaxRetryAttempts,
					sleepDurationProvider: retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					onRetry: (exception, span) =>
					{
						this.Log.LogError(exception, $"Get BCP share path failed - retry span: {span}");
						this.CheckLogin(exception);
					});

			return retryPolicy.ExecuteAsync(
				async ct =>
					{
						return await Task.Factory.FromAsync(
							(callback, stateObject) => this.ServiceInstance.BeginGetBcpSharePath(workspaceId, callback, stateObject),
							this.ServiceInstance.EndGetBcpSharePath,
							null).ConfigureAwait(false);
					},
					token);
		}

		/// <inheritdoc />
		public Task<BcpStorageReport> GetBcpShareStorageReportAsync(int workspaceId, CancellationToken token)
		{
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					retryCount: this.MaxRetryAttempts,
					sleepDurationProvider: retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					onRetry: (exception, span) =>
					{
						this.Log.LogError(exception, $"Get BCP share space report failed - retry span: {span}");
						this.CheckLogin(exception);
					});

			return retryPolicy.ExecuteAsync(
				async ct =>
				{
					string[][] table = await Task.Factory.FromAsync(
						(callback, stateObject) => this.ServiceInstance.BeginGetBcpShareSpaceReport(workspaceId, callback, stateObject),
						this.ServiceInstance.EndGetBcpShareSpaceReport,
						null).ConfigureAwait(false);

					// Each row is read as a [key, value] pair. A repeated key, or a row with fewer
					// than two cells, throws, and the whole call is retried.
					Dictionary<string, string> valueTable = table.ToDictionary(line => line[0], line => line[1]);

					var report = new BcpStorageReport();

					// Keys that are missing leave their fields at the default; an unparsable value
					// becomes 0 through TryGetStorageReportBytes.
					if (valueTable.ContainsKey("Drive Name"))
					{
						report.DriveName = valueTable["Drive Name"];
					}

					if (valueTable.ContainsKey("Free Space"))
					{
						report.TotalAvailableBytes = this.TryGetStorageReportBytes(valueTable["Free Space"]);
					}

					if (valueTable.ContainsKey("Used Space"))
					{
						report.TotalUsedBytes = this.TryGetStorageReportBytes(valueTable["Used Space"]);
					}

					if (valueTable.ContainsKey("Total Space"))
					{
						report.TotalBytes = this.TryGetStorageReportBytes(valueTable["Total Space"]);
					}

					return report;
				},
				token);
		}

		/// <inheritdoc />
		public Task<bool> ValidateBcpShareAsync(int workspaceId, CancellationToken token)
		{
			if (workspaceId < 1 && workspaceId != -1)
			{
				throw new ArgumentOutOfRangeException(nameof(workspaceId));
			}

			this.Initialize();

			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetryAsync(
					retryCount: this.MaxRetryAttempts,
					sleepDurationProvider: retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					onRetry: (exception, span) =>
					{
						this.Log.LogError(exception, $"Validate BCP Share failed - retry span: {span}");
						this.CheckLogin(exception);
					});

			return retryPolicy.ExecuteAsync(
				async ct =>
				{
					bool result = await Task.Factory.FromAsync(
						(callback, stateObject) => this.ServiceInstance.BeginValidateBcpShare(workspaceId, callback, stateObject),
						this.ServiceInstance.EndValidateBcpShare,
						null).ConfigureAwait(false);
					return result;
				},
				token);
		}

		/// <inheritdoc />
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Checks whether a login error occurred in the given exception and re-logs back into Relativity.
		/// </summary>
		/// <param name="exception">The exception to the checked for a login error(s).</param>
		protected void CheckLogin(Exception exception)
		{
			// The texts of the exception and of its inner exception are both searched, because a
			// server fault is often wrapped.
			var exceptionText = new List<string> { exception.ToString() };
			exceptionText.Add(exception.InnerException?.ToString() ?? string.Empty);

			// Markers are found by case-insensitive substring match anywhere in the text,
			// including stack traces.
			bool isAccessDeniedException = exceptionText.Any(x => x.IndexOf("kcuraaccessdeniedmarker", StringComparison.OrdinalIgnoreCase) != -1);
			bool isNeedToReLoginException = exceptionText.Any(x => x.IndexOf("NeedToReLoginException", StringComparison.OrdinalIgnoreCase) != -1);

			// Access denied takes priority; the rest is checked only when it is absent. Any other
			// exception triggers no login.
			if (isAccessDeniedException)
			{
				this.Log.LogInformation("An access denied exception occurred and requesting a new distributed login token.");
				this.UserManagerService.Login();
			}
			else if (isNeedToReLoginException)
			{
				// Both branches log in; they differ only in the message logged.
				if (string.IsNullOrWhiteSpace(this.UserManagerService.DistributedToken))
				{
					this.Log.LogInformation("The distributed login token is null or empty and requesting a distributed login token.");
					this.UserManagerService.Login();
					return;
				}

				this.Log.LogInformation("The distributed login token has expired and requesting a new distributed login token.");
				this.UserManagerService.Login();
			}
		}
		
		/// <summary>
		/// Disposes the web service.
		/// </summary>
		/// <param name="disposing">Indicates whether unmanaged objects are being disposed.</param>
		protected virtual void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				if (disposing && this.ServiceInstance != null)
				{
					this.ServiceInstance.Dispose();
				}

				this.disposed = true;
			}
		}

		/// <summary>
		/// Initializes the Web API service.
		/// </summary>
		protected virtual void Initialize()
		{
			if (this.initialized)
			{
				return;
			}

			// The file service is created once per instance; a later Initialize returns early, so
			// its credentials and timeout are fixed at first use.
			this.ServiceInstance = new FileIO
			{
				Credentials = WebApiService.GetWebApiHttpCredential(this.ConnectionInfo).CreateCredentials(),
				CookieContainer = this.Configuration.CookieContainer,
				Timeout = (int)TimeSpan.FromSeconds(this.TimeoutSeconds).TotalMilliseconds,
				Url = UrlHelper.Combine(WebApiService.GetWebApiServiceUrl(this.ConnectionInfo, this.Log), "FileIO.asmx").ToString()
			};

			ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
			this.initialized = true;
		}

		private long TryGetStorageReportBytes(string value)
		{
			try
			{
				// Values are expected like "1024 MB", parsed with the invariant culture. ByteSize
				// scales the megabytes to bytes, so "2 MB" gives 2,097,152 if binary megabytes are
				// used.
				var size = ByteSize.FromMegaBytes(Convert.ToDouble(value.Replace(" MB", string.Empty), CultureInfo.InvariantCulture));
				return Convert.ToInt64(size.Bytes);
			}
			catch (Exception e)
			{
				this.Log.LogError(e, "Failed to convert the {BcpValue} BCP storage report value to a long data type.", value);
				return 0;
			}
		}
	}
}
