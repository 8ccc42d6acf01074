namespace Relativity.Transfer
{
    /// <summary>
    /// Provides functions for building instances of Relativity services.
    /// </summary>
    /// <!-- Warning: do not make any breaking changes to this interface, as it is used by external developers -->
    public interface IRelativityServiceFactory
    {
        /// <summary>
        /// Gets the connection information.
        /// </summary>
        RelativityConnectionInfo ConnectionInfo { get; }

        /// <summary>
        /// Gets or sets the maximum number of retry attempts.
        /// </summary>
        int MaxRetryAttempts { get; set; }

        /// <summary>
        /// Gets or sets the maximum number of seconds before the web request times out.
        /// </summary>
        double TimeoutSeconds { get; set; }

        /// <summary>
        /// Builds an instance of the credential service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        ICredentialService CreateCredentialService();

        /// <summary>
        /// Builds an instance of the apm metrics service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IApmMetricsService CreateApmMetricsService();

        /// <summary>
        /// Builds an instance of the instance details service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IInstanceDetailsService CreateInstanceDetailsService();

        /// <summary>
        ///     Builds a speed tester.
        /// </summary>
        /// <returns>
        ///     The instance.
        /// </returns>
        ITargetRateValidator CreateTargetRateValidator();

        /// <summary>
        ///     Builds an instance of a target rate throttler with the defined connection information.
        /// </summary>
        /// <returns>
        ///     The instance.
        /// </returns>
        ITargetRateThrottler CreateTargetRateThrottler();

        /// <summary>
        /// Builds an instance of the relativity manager service with the defined connection information.
        /// </summary>
        /// <param name="service">The user manager service.</param>
        /// <returns>
        /// The instance.
        /// </returns>
        IRelativityManagerService CreateRelativityManagerService(IUserManagerService service);

        /// <summary>
        /// This overload also takes a client configuration.
        /// </summary>
        IRelativityManagerService CreateRelativityManagerService(IUserManagerService service, ClientConfiguration configuration);

        /// <summary>
        /// Builds an instance of the resource pool service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IResourcePoolService CreateResourcePoolService();

        /// <summary>
        /// Builds an instance of the resource server service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IResourceServerService CreateResourceServerService();

        /// <summary>
        /// Builds an instance of the user manager service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IUserManagerService CreateUserManagerService();

        /// <summary>
        /// This overload also takes a client configuration.
        /// </summary>
        IUserManagerService CreateUserManagerService(ClientConfiguration configuration);

        /// <summary>
        /// Builds an instance of the workspace service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IWorkspaceService CreateWorkspaceService();

        /// <summary>
        ///     Gets the path validation provider.
        /// </summary>
        IPathValidationProvider PathValidationProvider { get; }

        /// <summary>
        /// Builds an instance of the file share service with the defined connection information.
        /// </summary>
        /// <returns>
        /// The instance.
        /// </returns>
        IFileShareService CreateFileShareService(int fileShareId);

        /// <summary>
        ///     Creates the instance setting service.
        /// </summary>
        /// <returns>Instance setting service</returns>
        IInstanceSettingService CreateInstanceSettingService();
    }
}
