namespace Relativity.Transfer
{
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    ///     Retrieves instance settings from Relativity.
    /// </summary>
    /// <!-- Warning: do not make any breaking changes to this interface, as it is used by external developers -->
    public interface IInstanceSettingService
    {
        #region Properties

        /// <summary>
        ///     Gets the connection information.
        /// </summary>
        RelativityConnectionInfo ConnectionInfo { get; }

        /// <summary>
        ///     Gets or sets the maximum number of retry attempts.
        /// </summary>
        int MaxRetryAttempts { get; set; }

        /// <summary>
        ///     Gets or sets the maximum number of seconds before the web request times out.
        /// </summary>
        double TimeoutSeconds { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        ///     Returns a collection of instance settings.
        /// </summary>
        /// <param name="token">
        ///     The cancellation token.
        /// </param>
        /// <returns>
        ///     The collection of instance settings.
        /// </returns>
        Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token);

        /// <summary>
        ///     Returns instance setting that key CloudInstance in section Relativity.
        /// </summary>
        /// <param name="token">
        ///     The cancellation token.
        /// </param>
        /// <returns>
        ///     True if the instance setting is a cloud instance, otherwise False.
        /// </returns>
        Task<bool> GetCloudInstanceAsync(CancellationToken token);

        /// <summary>
        ///     Returns the instance id.
        /// </summary>
        /// <param name="token">
        ///     The cancel token.
        /// </param>
        /// <returns>
        ///     The instance id.
        /// </returns>
        Task<System.Guid?> GetInstanceIdAsync(CancellationToken token);

        /// <summary>
        ///     Returns a specific instance setting.
        /// </summary>
        /// <param name="section">
        ///     The section (i.e., grouping) of instance setting.
        /// </param>
        /// <param name="name">
        ///     The name of the instance setting.
        /// </param>
        /// <param name="token">
        ///     The cancellation token.
        /// </param>
        /// <returns>
        ///     The instance setting.
        /// </returns>
        Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token);

        #endregion Methods
    }
}
