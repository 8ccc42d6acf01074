/*
 * Asks an ordered chain of setting retrievers in turn and returns the first non-null answer,
 * treating any retriever that throws as unavailable. Retrievers are tried in the order Register
 * added them, so the first one registered is the primary source and later ones act as fallbacks.
 */
namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    internal class InstanceSettingsWithFallbackRetriever : IInstanceSettingRetriever
    {
        /// <summary>
        /// Insertion order sets priority; duplicates are kept and would be queried twice.
        /// </summary>
        private readonly IList<IInstanceSettingRetriever> retrievers;
        private readonly ITransferLog log;

        public InstanceSettingsWithFallbackRetriever(ITransferLog transferLog)
        {
            this.log = transferLog;
            this.retrievers = new List<IInstanceSettingRetriever>();
        }

        public void Register(IInstanceSettingRetriever retriever)
        {
            this.retrievers.Add(retriever);
        }

        public async Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token)
        {
            foreach (var retriever in this.retrievers)
            {
                // Any exception, including one raised by cancelling the token, is logged as a
                // warning and the loop moves on to the next retriever with the same token.
                try
                {
                    var instanceSettings = await retriever.GetAllAsync(token).ConfigureAwait(false);
                    if (instanceSettings != null)
                    {
                        return instanceSettings;
                    }
                }
                catch (Exception e)
                {
                    // If retriever is not able to retrieve instance settings we try the next one.
                    this.log.LogWarning(e, "There was and error during fetching of the instance settings.");
                }
            }

            // Reached when no retriever is registered, when each one returned null or when each
            // one threw, so callers must handle a null result.
            return null;
        }

        public async Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token)
        {
            foreach (var retriever in this.retrievers)
            {
                try
                {
                    var instanceSetting = await retriever.GetSingleAsync(section, name, token).ConfigureAwait(false);
                    // A null setting counts as not found, so the next retriever gets a chance.
                    if (instanceSetting != null)
                    {
                        return instanceSetting;
                    }
                }
                catch (Exception e)
                {
                    // If retriever is not able to retrieve instance settings we try the next one.
                    this.log.LogWarning(e, $"There was and error during fetching of the instance setting: {section} {name}.");
                }
            }

            return null;
        }
    }
}
