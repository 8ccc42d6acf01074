namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;

    using Newtonsoft.Json;

    using Polly;

    using Relativity.Services.ServiceProxy;
    using Relativity.Transfer.Resources;

    /// <summary>
    /// Represent the web api implementation for retrieving Relativity instance settings.
    /// </summary>
    internal class WebApiInstanceSettingsRetriever : IInstanceSettingRetriever
    {
        private readonly IServiceFactory serviceFactory;

        private readonly RelativityConnectionInfo connectionInfo;

        private readonly ITransferLog transferLog;

        /// <summary>
        /// Initializes a new instance of the <see cref="WebApiInstanceSettingsRetriever" /> class.
        /// </summary>
        /// <param name="serviceFactory">The service factory.</param>
        /// <param name="connectionInfo">The connection to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        public WebApiInstanceSettingsRetriever(IServiceFactory serviceFactory, RelativityConnectionInfo connectionInfo, ITransferLog transferLog)
        {
            this.transferLog = transferLog;
            this.connectionInfo = connectionInfo;
            this.serviceFactory = serviceFactory;
        }

        /// <summary>
        /// Gets all Relativity instance settings.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>The paginated list of instance settings.</returns>
        public async Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token)
        {
            // This shares the host-keyed cache entry with InstanceSettingsRetriever, so one
            // retriever can serve a list that the other fetched.
            using (MemoryCacheRepository cacheRepository = new MemoryCacheRepository(TransferCache.Default))
            {
                string key = CoreMemoryCacheKeys.CreateInstanceSettingsKey(this.connectionInfo.Host);
                // A cached empty list counts as a hit, so the server is not queried again for that
                // host.
                IEnumerable<InstanceSetting> cachedSettings = cacheRepository.SelectByKey<List<InstanceSetting>>(key);
                if (cachedSettings != null)
                {
                    return cachedSettings;
                }

                // The check and the fetch are not atomic, so parallel cold calls may each reach
                // the server.
                var instanceSettings = await this.GetAllFromRelativityAsync(token).ConfigureAwait(false);
                cacheRepository.Upsert(key, instanceSettings);

                return instanceSettings;
            }
        }

        /// <summary>
        /// Gets all the instance settings from the Relativity server.
        /// </summary>
        /// <returns>The <see cref="Task"/>.</returns>
        private async Task<IEnumerable<InstanceSetting>> GetAllFromRelativityAsync(CancellationToken token)
        {
            var instanceSettings = new List<InstanceSetting>();

            // One configuration object is shared by both services so that the relativity manager
            // is built with the same settings as the user it logs in with.
            var configuration = new ClientConfiguration();

            using (IUserManagerService userManagerService = this.serviceFactory.CreateUserManagerWebApiService(configuration))
            {
                using (IRelativityManagerService relativityManagerService = this.serviceFactory.CreateRelativityManagerWebApiService(userManagerService, configuration))
                {
                    this.transferLog.LogDebug("Preparing to retrieve instance settings from the '{Host}' Relativity server...", this.connectionInfo.Host);
                    // Nothing catches errors here, unlike InstanceSettingsRetriever. Login and
                    // query exceptions reach the caller without being wrapped.
                    userManagerService.Login();
                    var instanceSettingsFromRelativity = await relativityManagerService.GetInstanceSettingsAsync(token).ConfigureAwait(false);
                    instanceSettings.AddRange(instanceSettingsFromRelativity);
                    this.transferLog.LogDebug(
                        "Successfully retrieved {Count} instance settings from the '{Host}' Relativity server.", instanceSettings.Count, this.connectionInfo.Host);
                }
            }

            return instanceSettings;
        }

        /// <summary>
        /// Gets a single Relativity instance setting matching the conditions.
        /// </summary>
        /// <param name="section">The instance setting section.</param>
        /// <param name="name">The instance setting name.</param>
        /// <param name="token">The cancellation token.</param>
        public async Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token)
        {
            var instanceSettings = await this.GetAllAsync(token).ConfigureAwait(false);
            // Matching ignores case, and the first match wins when there are duplicates.
            return instanceSettings.FirstOrDefault(x => string.Compare(x.Section, section, StringComparison.OrdinalIgnoreCase) == 0
                                                        && string.Compare(x.Name, name, StringComparison.OrdinalIgnoreCase) == 0);
        }
    }
}
