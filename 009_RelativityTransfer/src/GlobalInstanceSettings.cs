/*
 * Reads the maximum allowed target data rate, in Mbps, from the Relativity.DataTransfer instance
 * setting through the injected setting service, and returns it as a nullable cap where null means
 * an unlimited rate. Any path that cannot produce an integer falls back to null: a missing
 * setting, an unparsable value or a thrown error. The lookup therefore never passes an exception
 * on to its callers.
 */
using System;
using System.Threading.Tasks;

namespace Relativity.Transfer
{
    internal class GlobalInstanceSettings : IGlobalInstanceSettings
    {
        private const string Section = "Relativity.DataTransfer";
        private const string MaxAllowedTargetDataRateSetting = "TapiMaxAllowedTargetDataRateMbps";

        private readonly IInstanceSettingService instanceSettingService;
        private readonly ITransferLog logger;

        public GlobalInstanceSettings(
            IInstanceSettingService instanceSettingService,
            ITransferLog logger)
        {
            if (instanceSettingService == null)
            {
                throw new ArgumentNullException(nameof(instanceSettingService));
            }

            if (logger == null)
            {
                throw new ArgumentNullException(nameof(logger));
            }

            this.instanceSettingService = instanceSettingService;
            this.logger = logger;
        }

        public async Task<int?> GetMaxAllowedTargetDataRateMbpsAsync()
        {
            // Null is the one "no limit" value returned by the missing, unparsable and error
            // branches.
            int? unlimitedTransferRate = null;
            try
            {
                var instanceSetting = await this.instanceSettingService
                    .GetSingleAsync(
                        Section,
                        MaxAllowedTargetDataRateSetting,
                        System.Threading.CancellationToken.None)
                    .ConfigureAwait(false);

                if (instanceSetting == null)
                {
                    return unlimitedTransferRate;
                }

                // A value such as "250" yields 250, while "12.5" or "fast" fails to parse and
                // yields null; zero and negative integers are passed through unchanged.
                bool success = int.TryParse(instanceSetting.Value, out int maxAllowedTargetDataRateMbps);
                if (success)
                {
                    return maxAllowedTargetDataRateMbps;
                }

                return unlimitedTransferRate;
            }
            catch (Exception ex)
            {
                logger.LogError(ex, "Error while retrieving max allowed target data rate setting from Relativity. Max allowed target data rate for transfer set to unlimited.");
                return unlimitedTransferRate;
            }
        }
    }
}
