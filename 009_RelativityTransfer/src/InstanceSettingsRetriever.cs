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
    /// Coordinates calls to the relativity manager and rest client where caching support is needed.
    /// </summary>
    internal class InstanceSettingsRetriever : IInstanceSettingRetriever
    {
        private readonly RelativityConnectionInfo connectionInfo;

        private readonly IRelativityServiceFactory serviceFactory;

        private readonly ITransferLog transferLog;

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSettingsRetriever" /> class.
        /// </summary>
        /// <param name="serviceFactory">The service factory.</param>
        /// <param name="connectionInfo">The connection information to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        public InstanceSettingsRetriever(IRelativityServiceFactory serviceFactory, RelativityConnectionInfo connectionInfo, ITransferLog transferLog)
        {
            this.transferLog = transferLog;
            this.connectionInfo = connectionInfo;
            this.serviceFactory = serviceFactory;
        }

        /// <summary>
        /// Gets all Relativity instance settings.
        /// </summary>
        /// <returns>The collection of instance settings.</returns>
        public async Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token)
        {
            // Read-through cache keyed by host. Every retriever for the same host shares one entry
            // in TransferCache.Default, whichever retriever filled it.
            using (MemoryCacheRepository cacheRepository = new MemoryCacheRepository(TransferCache.Default))
            {
                string key = CoreMemoryCacheKeys.CreateInstanceSettingsKey(this.connectionInfo.Host);
                // The entry is read back as List<InstanceSetting>. An entry stored under another
                // type would likely read as null here and cause a fresh fetch.
                IEnumerable<InstanceSetting> cachedSettings = cacheRepository.SelectByKey<List<InstanceSetting>>(key);
                // A cached empty list is not null, so it is returned and the server is not asked
                // again.
                if (cachedSettings != null)
                {
                    return cachedSettings;
                }

                // There is no lock around the check and the fetch, so concurrent calls on an empty
                // cache can each fetch, and the last Upsert wins.
                var instanceSettings = await this.GetAllFromRelativityAsync(token).ConfigureAwait(false);
                cacheRepository.Upsert(key, instanceSettings);

                return instanceSettings;
            }
        }

        /// <summary>
        /// Gets a single Relativity instance setting matching the conditions.
        /// </summary>
        /// <param name="section">The instance setting section.</param>
        /// <param name="name">The instance setting name.</param>
        /// <returns>An instance of <see cref="InstanceSetting"/>; otherwise, null.</returns>
        public async Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token)
        {
            var instanceSettings = await this.GetAllAsync(token).ConfigureAwait(false);
            // Section and name are matched in memory, ignoring case. Null is returned when nothing
            // matches.
            return instanceSettings.FirstOrDefault(x => string.Compare(x.Section, section, StringComparison.OrdinalIgnoreCase) == 0
                                                        && string.Compare(x.Name, name, StringComparison.OrdinalIgnoreCase) == 0);
        }

        /// <summary>
        /// Gets all the instance settings from the Relativity server.
        /// </summary>
        /// <returns>The <see cref="Task"/>.</returns>
        private async Task<IEnumerable<InstanceSetting>> GetAllFromRelativityAsync(CancellationToken token)
        {
            var instanceSettings = new List<InstanceSetting>();
            // The user manager is passed in when the relativity manager is created, so it is
            // disposed after that service, in reverse order of the using blocks.
            using (IUserManagerService userManagerService = this.serviceFactory.CreateUserManagerService())
            {
                using (IRelativityManagerService relativityManagerService = this.serviceFactory.CreateRelativityManagerService(userManagerService))
                {
                    this.transferLog.LogDebug("Preparing to retrieve instance settings from the '{Host}' Relativity server...", this.connectionInfo.Host);
                    try
                    {
                        // Logging in comes first because the settings call below relies on that
                        // session.
                        userManagerService.Login();
                        var instanceSettingsFromRelativity = await relativityManagerService.GetInstanceSettingsAsync(token).ConfigureAwait(false);
                        instanceSettings.AddRange(instanceSettingsFromRelativity);
                    }
                    catch (Exception ex)
                    {
                        // Every failure, cancellation included, is logged and wrapped in a
                        // TransferException. Callers that check for OperationCanceledException
                        // will not see it.
                        this.transferLog.LogError(ex, "Retrieving instance settings from {Host} resulted in an error.", this.connectionInfo.Host);
                        throw new TransferException(string.Format(CoreStrings.InstanceSettingsRetrievalExceptionMessage, this.connectionInfo.Host, ex.Message), ex);
                    }

                    this.transferLog.LogDebug(
                        "Successfully retrieved {Count} instance settings from the '{Host}' Relativity server.",
                        instanceSettings.Count,
                        this.connectionInfo.Host);
                }
            }

            return instanceSettings;
        }
    }
}
