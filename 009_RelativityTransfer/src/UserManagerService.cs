using System;

using Polly;
using System.Net;
using System.Globalization;

using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a service for authenticating users and obtaining user tokens.
	/// </summary>
	internal sealed class UserManagerService : IUserManagerService
	{
		private readonly ClientConfiguration configuration;

		private readonly ITransferLog log;

		private bool initialized;

		private bool disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="UserManagerService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity Web API connection information.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="log">A transfer log instance.</param>
		public UserManagerService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: this(connectionInfo, configuration, log, configuration.MaxHttpRetryAttempts, configuration.HttpTimeoutSeconds)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UserManagerService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The Relativity Web API connection information.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="log">A transfer log instance.</param>
		/// <param name="maxRetryAttempts">The maximum retry attempts.</param>
		/// <param name="timeoutSeconds">The timeout in seconds.</param>
		public UserManagerService(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log, int maxRetryAttempts, double timeoutSeconds)
		{
			if (connectionInfo == null)
			{
				throw new ArgumentNullException("connectionInfo");
			}

			if (configuration == null)
			{
				throw new ArgumentNullException("configuration");
			}

			if (log == null)
			{
				throw new ArgumentNullException("log");
			}

			this.configuration = configuration;
			this.ConnectionInfo = connectionInfo;
			this.log = log;
			this.disposed = false;
			this.DistributedToken = null;
			this.initialized = false;
			this.MaxRetryAttempts = maxRetryAttempts;
			this.TimeoutSeconds = timeoutSeconds;
		}

		/// <inheritdoc />
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <inheritdoc />
		public string DistributedToken { get; private set; }

		/// <summary>
		/// Gets or sets the maximum HTTP retry attempts.
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the timeout seconds.
		/// </summary>
		public double TimeoutSeconds { get; set; }

		/// <inheritdoc />
		public void Login()
		{
			// Sets the TLS protocols only on the first login of this instance.
			this.Initialize();

			// Every exception is retried, including an unsupported credential or a rejected login.
			// Waits are 2, 4, 8 seconds and so on, and the last failure propagates.
			var retryPolicy = Policy
				.Handle<Exception>()
				.WaitAndRetry(
					this.MaxRetryAttempts,
					retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
					(exception, span) =>
					{
						this.log.LogError(exception, $"Login - retry span: {span}");
					});

			retryPolicy.Execute(
				() =>
				{
					// A new proxy per attempt, disposed when the attempt ends, so each attempt
					// starts from a newly configured proxy; the cookie container is still shared.
					using (var manager = new UserManager())
					{
						manager.Credentials = WebApiService.GetWebApiHttpCredential(this.ConnectionInfo).CreateCredentials();
						manager.CookieContainer = this.configuration.CookieContainer;
						manager.Timeout = (int)TimeSpan.FromSeconds(this.TimeoutSeconds).TotalMilliseconds;
						manager.Url = UrlHelper.Combine(WebApiService.GetWebApiServiceUrl(this.ConnectionInfo, this.log), "UserManager.asmx")
							.ToString();

						manager.ClearCookiesBeforeLogin();

						// The login needs a user name and password. Any credential that does not
						// yield a NetworkCredential fails the attempt.
						var networkCredential = this.ConnectionInfo.Credential.CreateCredentials() as NetworkCredential;
						if (networkCredential == null)
						{
							string message = string.Format(CultureInfo.CurrentCulture, CoreStrings.HttpCredentialNotSupportedMessage, this.ConnectionInfo.Credential.GetType().ToString());
							throw new InvalidOperationException(message);
						}

						// Progress messages are written only when command-line mode is off.
						if (!GlobalSettings.Instance.CommandLineModeEnabled)
						{
							this.log.LogInformation("Preparing to perform a login via distributed API...");
						}

						// Integrated Security uses a completely different mechanism for authentication. We need to get the NTLM token.
						// Once we're done, we'll dispose of the web proxy object to ensure that we don't inadvertently use the token
						// for other operations in which case we'd get an exception because Windows Integrated Security was used.
						if (!(this.ConnectionInfo.Credential is IntegratedSecurityCredential))
						{
							// Perform login against the manager.
							if (!manager.Login(networkCredential.UserName, networkCredential.Password))
							{
								throw new InvalidOperationException(CoreStrings.DistributedLoginFailedMessage);
							}
						}

						if (!GlobalSettings.Instance.CommandLineModeEnabled)
						{
							this.log.LogInformation("Successfully performed a login using the distributed API.");
							this.log.LogInformation("Preparing to request a distributed login token...");
						}

						// Once we are logged in, get the distributed authentication token.
						this.DistributedToken = manager.GenerateDistributedAuthenticationToken();

						// A null, empty or whitespace token counts as a failed attempt and
						// triggers a retry.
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

		#region DisposableObject
		/// <inheritdoc />
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Nothing is held that needs releasing; the flag only makes repeated calls harmless.
		/// </summary>
		private void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
				}

				disposed = true;
			}
		}
		#endregion //DisposableObject

		/// <summary>
		/// Initializes the service.
		/// </summary>
		private void Initialize()
		{
			if (this.initialized)
			{
				return;
			}

			// Replaces, rather than adds to, the protocols for the whole AppDomain, so it affects
			// every HTTP connection opened afterwards, not just this service's.
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
			this.initialized = true;
		}
	}
}
