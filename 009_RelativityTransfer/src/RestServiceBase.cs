using System;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.InstanceSettings;

namespace Relativity.Transfer
{
	/// <summary>
	/// Serves as the base class for accessing RESTful services.
	/// </summary>
	public abstract class RestServiceBase
	{
		#region Fields

		private readonly IInstanceSettingsConfigurationService instanceSettingsConfigurationService;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="RestServiceBase" /> class.
		/// </summary>
		/// <param name="connectionInfo">The object containing Relativity connection information.</param>
		/// <exception cref="ArgumentNullException">connectionInfo</exception>
		protected RestServiceBase(RelativityConnectionInfo connectionInfo)
			: this(connectionInfo, new NullTransferLog())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RestServiceBase"/> class.
		/// </summary>
		/// <param name="connectionInfo">The object containing Relativity connection information.</param>
		/// <param name="log">The log to use for writing messages.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// log
		/// </exception>
		protected RestServiceBase(RelativityConnectionInfo connectionInfo, ITransferLog log)
			: this(connectionInfo, log, 5, 300)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RestServiceBase"/> class.
		/// </summary>
		/// <param name="connectionInfo">The object containing Relativity connection information.</param>
		/// <param name="log">The log to use for writing messages.</param>
		/// <param name="maxRetryAttempts">The maximum number of times to attempt
		/// an operation.  A value of 5 is used by default when the assigned value is <c>0</c>.</param>
		/// <param name="timeoutSeconds">The transfer connection timeout, in seconds.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// log
		/// </exception>
		protected RestServiceBase(
			RelativityConnectionInfo connectionInfo,
			ITransferLog log,
			int maxRetryAttempts,
			double timeoutSeconds)
			: this(
				connectionInfo,
				new ClientConfiguration { MaxHttpRetryAttempts = maxRetryAttempts, HttpTimeoutSeconds = timeoutSeconds }
				, log)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RestServiceBase"/> class.
		/// </summary>
		/// <param name="connectionInfo">The object containing Relativity connection information.</param>
		/// <param name="configuration">The client configuration object.</param>
		/// <param name="log">The log to use for writing messages.</param>
		/// <exception cref="ArgumentNullException">
		/// connectionInfo
		/// or
		/// configuration
		/// or
		/// log
		/// </exception>
		protected RestServiceBase(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
		{
			// Both arguments are checked before any service is created, so a null argument fails
			// before any other work happens.
			this.ConnectionInfo = connectionInfo ?? throw new ArgumentNullException(nameof(connectionInfo));
			this.Log = log ?? throw new ArgumentNullException(nameof(log));

			// The configuration is checked here rather than with a null-coalescing throw because
			// it is only read, never stored.
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			// The file system service comes from the service locator, not from the factory built
			// below.
			this.FileSystemService = ServiceObjectLocator.GetService<IFileSystemService>();

			// Zero and negative values both fall back to 5 attempts and 300 seconds. The public
			// setters apply no such check, so a later assignment can still store 0.
			this.MaxRetryAttempts = configuration.MaxHttpRetryAttempts > 0
											? configuration.MaxHttpRetryAttempts
											: 5;
			this.TimeoutSeconds = configuration.HttpTimeoutSeconds > 0
				? configuration.HttpTimeoutSeconds
				: 300;

			// The factory receives the configuration unchanged, so the defaults applied above
			// exist only in these two properties.
			var factory = new ServiceFactory(connectionInfo, configuration, this.Log);
			this.ServiceFactory = factory;
			// Created once per instance and reused by every call to
			// GetIsRelativityOneInstanceAsync.
			this.instanceSettingsConfigurationService = factory.CreateInstanceSettingsConfigurationService();
		}
		#endregion

		#region Properties

		/// <summary>
		/// Gets the connection info.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets the maximum number of times to attempt an operation.  A value of 5 is used by default when the assigned value is <c>0</c>.
		/// </summary>
		/// <value>The max retry count.</value>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the transfer connection timeout for REST calls, in seconds.
		/// </summary>
		/// <value>The transfer connection timeout.</value>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Gets the Relativity services factory.
		/// </summary>
		/// <value>The Relativity services factory.</value>
		internal IRelativityServiceFactory ServiceFactory { get; }

		/// <summary>
		/// Gets the file system service.
		/// </summary>
		/// <value>The file system service.</value>
		protected IFileSystemService FileSystemService { get; }

		/// <summary>
		/// Gets the log.
		/// </summary>
		/// <value>The log.</value>
		protected ITransferLog Log { get; }

		#endregion

		/// <summary>
		/// Asks the instance settings service whether the instance is a cloud instance.
		/// ConfigureAwait(false) means the continuation does not need the caller's synchronization
		/// context.
		/// </summary>
		protected async Task<bool> GetIsRelativityOneInstanceAsync(CancellationToken token)
		{
			return await this.instanceSettingsConfigurationService.GetIsCloudInstanceAsync(token).ConfigureAwait(false);
		}
	}
}
