using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Net;
using Polly;

namespace Relativity.Transfer.Http
{
	/// <summary>
	/// Implements a connection to the UserManager web service.
	/// </summary>
	internal sealed class UserManagerService : IUserManagerService, IDisposable
	{
		#region Fields
		/// <summary>
		/// The connection information.
		/// </summary>
		private readonly RelativityConnectionInfo connectionInfo;

		/// <summary>
		/// The client configuration.
		/// </summary>
		private readonly HttpClientConfiguration configuration;

		/// <summary>
		/// The transfer log.
		/// </summary>
		private readonly ITransferLog log;

		/// <summary>
		/// Indicates if we already initialized the service points.
		/// </summary>
		private bool initialized;

		/// <summary>
		/// Indicate if we have disposed.
		/// </summary>
		private bool disposed;
		#endregion Fields

		#region Constructors
		/// <summary>
		/// Initializes a new instance of the <see cref="UserManagerService"/> class.
		/// </summary>
		/// <param name="connectionInfo">The connection information.</param>
		/// <param name="configuration">The transfer configuration.</param>
		/// <param name="log">The transfer log.</param>
		public UserManagerService(RelativityConnectionInfo connectionInfo, HttpClientConfiguration configuration, ITransferLog log)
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

			this.configuration = configuration;
			this.connectionInfo = connectionInfo;
			this.log = log;

			// Stays null until Login succeeds, so callers can test it for an active session.
			this.DistributedToken = null;
			this.RetryAttempts = this.configuration.MaxHttpRetryAttempts;
		}
		#endregion Constructors

		/// <summary>
		/// Gets the distributed authentication token.
		/// </summary>
		/// <value>The distributed authentication token.</value>
		public string DistributedToken { get; private set; }

		/// <summary>
		/// Gets or sets the retry attempts.
		/// </summary>
		/// <value>The retry attempts.</value>
		public int RetryAttempts { get; set; }

		/// <summary>
		/// Logs in using the connection information.
		/// </summary>
		public void Login()
		{
			this.Initialize();
			// Retries any exception, including a false result from Login. Attempt n waits 2^n
			// seconds, so three retries wait 2, 4 and 8 seconds. RetryAttempts is read here, so a
			// change before Login takes effect; zero means a single try.
			Policy.Handle<Exception>()
				.WaitAndRetry(
					this.RetryAttempts,
					retryAttempts => TimeSpan.FromSeconds(Math.Pow(2, retryAttempts)),
					(exception, span) => this.log.LogError(exception, $"Login - retry span: {span}"))
				.Execute(() =>
			{
				using (var manager = new UserManager())
				{
					manager.Credentials = CredentialsHelper.ToNetworkCredentials(this.connectionInfo.Credential);
					manager.CookieContainer = this.configuration.CookieContainer;
					// Converts seconds to the milliseconds the web service proxy expects, e.g.
					// 30.5 seconds gives 30500.
					manager.Timeout =
						(int)(this.configuration.TimeoutSeconds * 1000);
					manager.Url =
						string.Format(
							CultureInfo.InvariantCulture,
							"{0}/relativitywebapi/UserManager.asmx",
							this.connectionInfo.Host);
					// Clears cookies left in the shared container by an earlier session, so each
					// retry starts a fresh login.
					manager.ClearCookiesBeforeLogin();

					var credentials = CredentialsHelper.ToNetworkCredentials(this.connectionInfo.Credential);
					if (!manager.Login(credentials.UserName, credentials.Password))
					{
						throw new InvalidOperationException("The login failed.");
					}

					// Set only after a successful login; it stays null while every attempt fails,
					// and a later Login overwrites it.
					this.DistributedToken = manager.GenerateDistributedAuthenticationToken();
				}
			});
		}

		#region IDisposable Members
		/// <summary>
		/// Disposes the underlying resources.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Disposes the underlying resources.
		/// </summary>
		/// <param name="disposing">Indicates if we are disposing of resources.</param>
		private void Dispose(bool disposing)
		{
			if (this.disposed)
			{
				return;
			}

			// Only marks the instance disposed; a second call returns early and nothing else is
			// released.
			this.disposed = true;
		}
		#endregion IDisposable Members

		/// <summary>
		/// Initializes the service.
		/// </summary>
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Disposed via dispose pattern.")]
		private void Initialize()
		{
			if (this.initialized)
			{
				return;
			}

			// Sets the protocols process-wide for every ServicePoint, not only this service; it
			// runs once per instance before the first connection.
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

			this.initialized = true;
		}
	}
}
