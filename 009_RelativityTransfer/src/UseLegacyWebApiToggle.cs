/*
 * Exposes the client configuration's legacy web API setting as a toggle and logs a warning
 * whenever that setting reads as enabled.
 */
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
    internal class UseLegacyWebApiToggle : IToggle
    {
        private readonly ClientConfiguration clientConfiguration;
        private readonly ITransferLog log;

        public UseLegacyWebApiToggle(ClientConfiguration clientConfiguration, ITransferLog log)
        {
            this.clientConfiguration = clientConfiguration;
            this.log = log;
        }

        public bool Value
        {
            get
            {
                // The setting is read fresh on each access, so a configuration change shows on the
                // next read; a warning is logged on every read that returns true, not just the
                // first.
                var isTurnedOn = this.clientConfiguration.UseLegacyWebApi;
                LogIfTrue(isTurnedOn);
                return isTurnedOn;
            }
        }
        private void LogIfTrue(bool value)
        {
            if (value)
            {
                this.log.LogWarning(CoreStrings.WebApiObsoleteWarningMessage);
            }
        }
    }
}
