using Polly;
using Relativity.Transfer.Resources;
using System;
using System.Globalization;
using System.Net;

namespace Relativity.Transfer.WebApi
{
	/// <summary>
	/// Defines a simple Web API v1.0 service for Relativity UserManager.asmx object.
	/// </summary>
	[Obsolete(
		"WebAPI support will be removed in upcoming releases. In order to communicate with Relativity use Kepler Services. For more information, see KeplerServiceBase class.")]
	internal sealed class UserManagerWebApiService : IUserManagerService
	{
		private readonly ClientConfiguration configuration;

		private readonly ITransferLog log;

		private bool initialized;

		private bool disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="UserManagerWebApiService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity connection information.</param>
		/// <param name="configuration">The Relativity.Transfer configuration.</param>
		/// <param name="log">The verbose logger.</param>
		/// <exception cref="ArgumentNullException">
		/// <paramref name="connectionInfo"/> is <see langword="null"/>
		/// <para>- or -</para>
		/// <para><paramref name="configuration"/> is <see langword="null"/>.</para>
		/// <para>- or -</para>
		/// <para><paramref name="log"/> is <see langword="null"/>.</para>
		/// </exception>
		/// <exception cref="ArgumentException">
		/// <paramref name="configuration"/> is the wrong communication mode.
		/// </exception>
		public UserManagerWebApiService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException(nameof(connectionInfo));
			}

			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			if (log == null)
			{
				throw new ArgumentNullException(nameof(log));
			}

			// Only the legacy Web API mode is accepted; any other mode is rejected here rather
			// than at first use.
			if (!configuration.UseLegacyWebApi)
			{
				throw new ArgumentException(CoreStrings.InvalidCommunicationModeExceptionMessage, nameof(configuration.UseLegacyWebApi));
			}

			this.configuration = configuration;
			this.ConnectionInfo = connectionInfo;
			this.log = log;
			this.DistributedToken = null;
			this.MaxRetryAttempts = configuration.MaxHttpRetryAttempts;
			this.TimeoutSeconds = configuration.HttpTimeoutSeconds;
		}

		/// <inheritdoc />
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets distributed login token.
		/// </summary>
		public string DistributedToken { get; private set; }

		/// <summary>
		/// Maximum number of HTTP retries
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets HTTP Timeout in seconds.  Request lasting longer than this before completing will fail.
		/// </summary>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Performs a Relativity login to retrieve a distributed login token.
		/// </summary>
		public void Login()
		{
			this.Initialize();

			// The whole login is retried, including building a new client, with waits of 2^n
			// seconds. Unlike the data calls there is no login check on retry, which would
			// recurse.
			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetry(
					retryCount: this.MaxRetryAttempts,
					sleepDurationProvider: retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					onRetry: (exception, span) =>
					{
						this.log.LogError(exception, $"Login - retry span: {span}");
					});

			retryPolicy.Execute(() => 
			{
				using (var client = new UserManager())
				{
					client.Credentials = WebApiService.GetWebApiHttpCredential(this.ConnectionInfo).CreateCredentials();
					client.CookieContainer = this.configuration.CookieContainer;
					client.Timeout = (int)TimeSpan.FromSeconds(this.TimeoutSeconds).TotalMilliseconds;
					client.Url = UrlHelper.Combine(WebApiService.GetWebApiServiceUrl(this.ConnectionInfo, this.log), "UserManager.asmx").ToString();
					// Old session cookies are cleared from the shared container before login, so a
					// stale session cannot carry over into the new one.
					client.ClearCookiesBeforeLogin();

					// The login needs a user name and password, so any credential that does not
					// produce a NetworkCredential fails here, and that failure is retried too.
					NetworkCredential credential = this.ConnectionInfo.Credential.CreateCredentials() as NetworkCredential;

					if (credential == null)
					{
						throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, CoreStrings.HttpCredentialNotSupportedMessage, this.ConnectionInfo.Credential.GetType()));
					}

					if (!GlobalSettings.Instance.CommandLineModeEnabled)
					{
						this.log.LogInformation("Preparing to perform a login via distributed API...");
					}

					// Integrated security skips the explicit login and goes straight to token
					// generation. A false result from Login is raised as an exception, so it is
					// retried.
					if (!(this.ConnectionInfo.Credential is IntegratedSecurityCredential) && !client.Login(credential.UserName, credential.Password))
					{
						throw new InvalidOperationException(CoreStrings.DistributedLoginFailedMessage);
					}

					if (!GlobalSettings.Instance.CommandLineModeEnabled)
					{
						this.log.LogInformation("Successfully performed a login using the distributed API.");
						this.log.LogInformation("Preparing to request a distributed login token...");
					}

					// The token is stored before it is checked, so after a blank token it stays
					// blank until a later login succeeds.
					this.DistributedToken = client.GenerateDistributedAuthenticationToken();

					if (string.IsNullOrWhiteSpace(this.DistributedToken))
					{
						throw new InvalidOperationException(CoreStrings.DistributedTokenInvalidMessage);
					}

					if (!GlobalSettings.Instance.CommandLineModeEnabled)
					{
						this.log.LogInformation("Successfully retrieved a distributed login token.");
					}
				}
			});
		}
		
		/// <inheritdoc />
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// There is nothing to release here; the flag only records the call.
		/// </summary>
		private void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				this.disposed = true;
			}
		}

		/// <summary>
		/// Initializes the Web API service.
		/// </summary>
		private void Initialize()
		{
			if (this.initialized)
			{
				return;
			}

			// TLS 1.2 is OR-ed into the process-wide setting, so protocols that are already
			// enabled stay on; the flag stops it being added again.
			ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
			this.initialized = true;
		}
	}
}
