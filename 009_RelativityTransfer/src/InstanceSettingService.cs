namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    using Polly;

    using Relativity.Services.ServiceProxy;

    /// <summary>
    /// Represent the interface for retrieving Relativity instance settings.
    /// </summary>
    public class InstanceSettingService : IInstanceSettingService
    {
        /// <summary>
        /// The section name of the cloud instance setting.
        /// </summary>
        public const string CloudInstanceSectionName = "Relativity.Core";

        /// <summary>
        /// The name of the cloud instance setting.
        /// </summary>
        public const string CloudInstanceName = "CloudInstance";

        /// <summary>
        /// Held only for the ConnectionInfo property; all setting reads go through the retriever.
        /// </summary>
        private readonly RelativityConnectionInfo connectionInfo;

        private readonly IInstanceSettingRetriever instanceSettingRetriever;

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSettingService"/> class.
        /// </summary>
        /// <param name="connectionInfo">The connection to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        public InstanceSettingService(RelativityConnectionInfo connectionInfo, ITransferLog transferLog)
            : this(connectionInfo, transferLog, 5, 300.0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSettingService" /> class.
        /// </summary>
        /// <param name="connectionInfo">The connection to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        /// <param name="maxRetryAttempts">The number of attempts to retry transient exceptions.</param>
        /// <param name="timeoutSeconds">The http timeout measured in seconds to bypass for every request.</param>
        public InstanceSettingService(RelativityConnectionInfo connectionInfo, ITransferLog transferLog, int maxRetryAttempts, double timeoutSeconds)
        {
            // Both arguments are checked here, so the internal constructor that chains to this one
            // gets the same null checks.
            if (connectionInfo == null)
            {
                throw new ArgumentNullException(nameof(connectionInfo));
            }

            if (transferLog == null)
            {
                throw new ArgumentNullException(nameof(transferLog));
            }

            this.connectionInfo = connectionInfo;

            // These two properties are copied into the retriever only once, at construction.
            // Setting them later does not change how requests are retried or timed out.
            this.MaxRetryAttempts = maxRetryAttempts;
            this.TimeoutSeconds = timeoutSeconds;

            // The public constructors always use the legacy REST retriever. Only the internal
            // constructor can swap in another retriever.
            this.instanceSettingRetriever = new InstanceSettingsLegacyKeplerRetriever(connectionInfo, transferLog, maxRetryAttempts, timeoutSeconds);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSettingService"/> class.
        /// </summary>
        /// <param name="instanceSettingRetriever">The instance settings retriever service.</param>
        /// <param name="connectionInfo">The connection to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        internal InstanceSettingService(IInstanceSettingRetriever instanceSettingRetriever, RelativityConnectionInfo connectionInfo, ITransferLog transferLog)
            : this(connectionInfo, transferLog)
        {
            // This overwrites the legacy retriever that the chained constructor has just built, so
            // that retriever is created and then never used. MaxRetryAttempts and TimeoutSeconds
            // keep the defaults of 5 and 300 here.
            this.instanceSettingRetriever = instanceSettingRetriever;
        }

        /// <summary>
        /// Gets the connection information to Relativity.
        /// </summary>
        public RelativityConnectionInfo ConnectionInfo
        {
            get
            {
                return this.connectionInfo;
            }
        }

        /// <summary>
        /// Gets or sets the number of attempts to retry transient exceptions.
        /// </summary>
        public int MaxRetryAttempts { get; set; }

        /// <summary>
        /// Gets or sets the http timeout measured in seconds to bypass for every request.
        /// </summary>
        public double TimeoutSeconds { get; set; }

        /// <summary>
        /// Asynchronously gets all Relativity instance settings.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>The <see cref="Task"/>.</returns>
        public async Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token)
        {
            return await this.instanceSettingRetriever.GetAllAsync(token).ConfigureAwait(false);
        }

        /// <summary>
        /// Gets the cloud flag.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>
        /// The <see cref="Task" />.
        /// </returns>
        public async Task<bool> GetCloudInstanceAsync(CancellationToken token)
        {
            // A missing setting, a value that is not a boolean, and the value "false" all give
            // false, so a failed parse never throws.
            var setting = await GetSingleAsync(CloudInstanceSectionName, CloudInstanceName, token).ConfigureAwait(false);
            return setting != null && bool.TryParse(setting.Value, out bool isCloudInstance) && isCloudInstance;
        }

        /// <summary>
        /// Gets the instance identifier.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>
        /// The <see cref="Task" />.
        /// </returns>
        public async Task<Guid?> GetInstanceIdAsync(CancellationToken token)
        {
            // Looked up in the same section as the cloud flag.
            InstanceSetting setting = await GetSingleAsync(CloudInstanceSectionName, "InstanceIdentifier", token).ConfigureAwait(false);
            if (setting == null)
            {
                return null;
            }

            // A missing setting and a value that is not a GUID both come back as null, so callers
            // cannot tell them apart.
            return Guid.TryParse(setting.Value, out Guid instanceId) ? instanceId : (Guid?)null;
        }

        /// <summary>
        /// Asynchronously gets a single Relativity instance setting matching the conditions.
        /// </summary>
        /// <param name="section">The instance setting section.</param>
        /// <param name="name">The instance setting name.</param>
        /// <param name="token">The cancellation token.</param>
        /// <returns>The <see cref="Task"/>.</returns>
        public async Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token)
        {
            // Whether a miss returns null, and whether section and name are matched
            // case-sensitively, depend on the retriever in use.
            return await this.instanceSettingRetriever.GetSingleAsync(section, name, token).ConfigureAwait(false);
        }
    }
}
