namespace Relativity.Transfer
{
	using System;

	using Relativity.Transfer.InstanceSettings;
	using Relativity.Transfer.InstanceSettings.Configuration;
	using Relativity.Transfer.Kepler;
	using Relativity.Transfer.Validator;
	using Relativity.Transfer.WebApi;

	/// <summary>
	/// Defines a service factory.
	/// </summary>
	internal class ServiceFactory : IServiceFactory, IRelativityServiceFactory, IWebApiServiceFactory, IInstanceSettingsConfigurationServiceFactory
	{
		/// <summary>
		/// May be null when the four-argument constructor is given null; the PathValidationProvider
		/// property covers that case.
		/// </summary>
		private readonly IPathValidationProvider pathValidationProvider;

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceFactory"/> class.
		/// </summary>
		/// <param name="connectionInfo">The connection info.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="log">The log.</param>
		/// <exception cref="System.ArgumentNullException"> connectionInfo is null.-or-configuration is null.-or-log is null.</exception>
		public ServiceFactory(RelativityConnectionInfo connectionInfo, ClientConfiguration configuration, ITransferLog log)
			: this(connectionInfo, configuration, log, new PathValidationProvider())
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceFactory" /> class.
		/// </summary>
		/// <param name="connectionInfo">The connection info.</param>
		/// <param name="configuration">The configuration.</param>
		/// <param name="log">The log.</param>
		/// <param name="pathValidationProvider">The path validation provider.</param>
		/// <exception cref="System.ArgumentNullException">
		/// connectionInfo is null.-or-configuration is null.-or-log is null.
		/// </exception>
		public ServiceFactory(
			RelativityConnectionInfo connectionInfo,
			ClientConfiguration configuration,
			ITransferLog log,
			IPathValidationProvider pathValidationProvider)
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

			this.ConnectionInfo = connectionInfo;
			// The toggle is read from the constructor's configuration, so it decides Kepler or Web
			// API even when a create method is passed a different configuration.
			this.UseLegacyWebApiToggle = new UseLegacyWebApiToggle(configuration, log);
			this.TransferLog = log;
			this.MaxRetryAttempts = configuration.MaxHttpRetryAttempts;
			this.TimeoutSeconds = configuration.HttpTimeoutSeconds;
			this.Configuration = configuration;
			// Zero or negative configured timeouts fall back to 300 seconds, so HTTP clients built
			// here never get an unusable timeout.
			if (this.TimeoutSeconds <= 0)
			{
				this.TimeoutSeconds = 300;
			}

			this.pathValidationProvider = pathValidationProvider;
		}

		#endregion Constructors

		#region Properties

		/// <summary>
		/// Gets the connection info.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets or sets the maximum retry attempts for HTTP operations.
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets the timeout in seconds for HTTP operations.
		/// </summary>
		public double TimeoutSeconds { get; set; }

		protected ITransferLog TransferLog { get; }

		/// <summary>
		/// Gets the transfer configuration.
		/// </summary>
		protected ClientConfiguration Configuration { get; }
		
		public IPathValidationProvider PathValidationProvider
		{
			get
			{
				// A null provider yields a fresh default on every get, not one shared instance.
				return this.pathValidationProvider ?? new PathValidationProvider();
			}
		}

		protected IToggle UseLegacyWebApiToggle { get; }

		/// <summary>
		/// Creates a <see cref="ICredentialService"/>.
		/// </summary>
		/// <returns>A <see cref="ICredentialService"/>.</returns>
		public ICredentialService CreateCredentialService()
		{
			// The credential service is wrapped with a memory cache so repeated lookups need not
			// reach the server each time.
			return new CredentialServiceWithCache(
				new CredentialService(this.ConnectionInfo, this.Configuration, this.TransferLog),
				new MemoryCacheProvider());
		}

		/// <summary>
		/// Creates an APM Metrics Service.
		/// </summary>
		/// <returns>An APM Metrics Service.</returns>
		public IApmMetricsService CreateApmMetricsService()
		{
			return new ApmMetricsService(this.ConnectionInfo, this.Configuration, this.TransferLog);
		}

		/// <summary>
		/// Creates and Instance Details Service.
		/// </summary>
		/// <returns>An Instance Details Service.</returns>
		public IInstanceDetailsService CreateInstanceDetailsService()
		{
			return new InstanceDetailsService(this.ConnectionInfo, this.Configuration, this.TransferLog);
		}

		/// <summary>
		/// Creates an <see cref="ITargetRateValidator"/>.
		/// </summary>
		/// <returns>An <see cref="ITargetRateValidator"/>.</returns>
		public ITargetRateValidator CreateTargetRateValidator()
		{
			// Each validator gets its own configuration service built by
			// CreateInstanceSettingsConfigurationService.
			return new TargetRateValidator(this.CreateInstanceSettingsConfigurationService(), this.TransferLog);
		}

		/// <summary>
		/// Creates an <see cref="ITargetRateThrottler"/>.
		/// </summary>
		/// <returns>An <see cref="ITargetRateThrottler"/>.</returns>
		public ITargetRateThrottler CreateTargetRateThrottler()
		{
			return new TargetRateThrottler(this.CreateInstanceSettingsConfigurationService(), this.TransferLog);
		}

		/// <summary>
		/// Creates a <see cref="IRelativityManagerService"/>.
		/// </summary>
		/// <param name="service">The user manager service.</param>
		/// <returns>A <see cref="IRelativityManagerService"/>.</returns>
		public IRelativityManagerService CreateRelativityManagerService(IUserManagerService service)
		{
			return this.DoCreateRelativityManagerService(service, this.Configuration);
		}

		public IRelativityManagerService CreateRelativityManagerService(IUserManagerService service, ClientConfiguration configuration)
		{
			return this.DoCreateRelativityManagerService(service, configuration);
		}

		/// <summary>
		/// Creates a <see cref="IResourcePoolService"/>.
		/// </summary>
		/// <returns>A <see cref="IResourcePoolService"/>.</returns>
		public IResourcePoolService CreateResourcePoolService()
		{
			// Unlike most services here, this one takes the retry count and timeout directly, so
			// later changes to MaxRetryAttempts or TimeoutSeconds apply only to services created
			// afterwards.
			return new ResourcePoolService(this.ConnectionInfo, this.TransferLog, this.MaxRetryAttempts, this.TimeoutSeconds);
		}

		/// <summary>
		/// Creates a <see cref="IResourceServerService"/>.
		/// </summary>
		/// <returns>A <see cref="IResourceServerService"/>.</returns>
		public IResourceServerService CreateResourceServerService()
		{
			return new ResourceServerService(this.ConnectionInfo, this.Configuration, this.TransferLog);
		}

		/// <summary>
		/// Creates a <see cref="IUserManagerService"/>.
		/// </summary>
		/// <returns>A <see cref="IUserManagerService"/>.</returns>
		public IUserManagerService CreateUserManagerService()
		{
			return this.DoCreateUserManagerService(this.Configuration);
		}

		public IUserManagerService CreateUserManagerService(ClientConfiguration configuration)
		{
			return this.DoCreateUserManagerService(configuration);
		}

		public IWorkspaceService CreateWorkspaceService()
		{
			return new WorkspaceService(this.ConnectionInfo, this.Configuration, this.TransferLog);
		}
		
		public IFileShareService CreateFileShareService(int fileShareId)
		{
			// Every file share service is created with the last flag set to true; callers cannot
			// choose otherwise here.
			return new FileShareService(this.ConnectionInfo, this.Configuration, fileShareId, this.TransferLog, true);
		}

		public IInstanceSettingService CreateInstanceSettingService()
		{
			return new InstanceSettingService(
				new InstanceSettingsLegacyKeplerRetriever(this.ConnectionInfo, this.TransferLog),
				ConnectionInfo,
				TransferLog);
		}

		public IInstanceSettingsConfigurationService CreateInstanceSettingsConfigurationService()
		{
			var configurationWebapiRetriever = new InstanceSettingsConfigurationWebApiRetriever(
				this.TransferLog,
				new InstanceSettingService(new WebApiInstanceSettingsRetriever(this, this.ConnectionInfo, this.TransferLog), this.ConnectionInfo, this.TransferLog));

			// The Kepler retriever's REST client gets the factory timeout and a fixed 1 for its
			// final argument, not MaxRetryAttempts.
			var rest = new RestClient(new HttpConnectionInfo(this.ConnectionInfo), this.TransferLog, this.TimeoutSeconds, 1);
			var configurationKeplerRetriever = new InstanceSettingsConfigurationKeplerRetriever(this.TransferLog, this.ConnectionInfo, rest);

			// Both the Web API and Kepler retrievers are built every time, and the toggle chooses
			// between them inside the service; results are cached per connection.
			return new InstanceSettingsConfigurationServiceWithCache(
				new InstanceSettingsConfigurationService(this.TransferLog, this.UseLegacyWebApiToggle, configurationWebapiRetriever, configurationKeplerRetriever),
				new MemoryCacheProvider(),
				this.ConnectionInfo);
		}
		
		public IUserManagerService CreateUserManagerWebApiService(ClientConfiguration configuration)
		{
			// This writes to the caller's configuration object, so the flag stays set for anything
			// else sharing that instance.
			configuration.UseLegacyWebApi = true;
			return new UserManagerWebApiService(this.ConnectionInfo, configuration, this.TransferLog);
		}

		public IRelativityManagerService CreateRelativityManagerWebApiService(IUserManagerService service, ClientConfiguration configuration)
		{
			configuration.UseLegacyWebApi = true;
			return new RelativityManagerWebApiService(this.ConnectionInfo, configuration, service, this.TransferLog);
		}
		
		private IRelativityManagerService DoCreateRelativityManagerService(IUserManagerService service, ClientConfiguration configuration)
		{
			// With the toggle off, the Kepler service is returned and the user manager argument is
			// not used.
			if (!this.UseLegacyWebApiToggle.Value)
			{
				var relativityManagerService = new RelativityManagerKeplerService(this.ConnectionInfo, configuration, this.TransferLog);
				return relativityManagerService;
			}

			return this.CreateRelativityManagerWebApiService(service, configuration);
		}

		private IUserManagerService DoCreateUserManagerService(ClientConfiguration configuration)
		{
			if (!this.UseLegacyWebApiToggle.Value)
			{
				// The Kepler user manager is built without connection info, configuration or log,
				// unlike its Web API counterpart.
				var kepler = new UserManagerKeplerService();
				return kepler;
			}

			return this.CreateUserManagerWebApiService(configuration);
		}

		#endregion Properties
	}
}
