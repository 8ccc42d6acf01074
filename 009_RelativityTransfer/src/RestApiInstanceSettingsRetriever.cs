/*
 * Fetches instance settings from a Relativity server by posting a query to its REST instance
 * setting manager and mapping each returned artifact to an InstanceSetting. Both public lookups go
 * through one private method. The full listing sends no condition, while the single lookup sends a
 * condition that matches one section and name and keeps only the first result. Each call builds a
 * new HTTP client from the stored connection details, with the configured timeout and retry count
 * and an exponential backoff between retries. A response that is not successful becomes a
 * TransferException instead of an empty list.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Polly;
using Relativity.Transfer.Dto;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
    internal class RestApiInstanceSettingsRetriever : IInstanceSettingRetriever
    {
        private readonly double timeoutSeconds;
        private readonly int maxRetryAttempts;

        private readonly RelativityConnectionInfo connectionInfo;
        private readonly ITransferLog transferLog;

        public RestApiInstanceSettingsRetriever(
            RelativityConnectionInfo connectionInfo,
            ITransferLog transferLog)
            : this(connectionInfo, transferLog, 5, 300)
        {
        }

        public RestApiInstanceSettingsRetriever(
            RelativityConnectionInfo connectionInfo,
            ITransferLog transferLog,
            int maxRetryAttempts,
            double timeoutSeconds)
        {
            this.maxRetryAttempts = maxRetryAttempts;
            this.timeoutSeconds = timeoutSeconds;
            this.transferLog = transferLog;
            this.connectionInfo = connectionInfo;
        }

        public async Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token)
        {
            var instanceSettings = await this.GetInstanceSettingsAsync(null, token)
                .ConfigureAwait(false);
            return instanceSettings;
        }

        public async Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token)
        {
            var condition = string.Format(CultureInfo.InvariantCulture, @"('Section' IN ['{0}'] AND 'Name' IN ['{1}'])", section, name);
            var instanceSettings = await this.GetInstanceSettingsAsync(condition, token)
                .ConfigureAwait(false);

            // Returns null when the query matches nothing, which lets a fallback chain move on to
            // its next retriever.
            return instanceSettings.FirstOrDefault();
        }

        private async Task<IEnumerable<InstanceSetting>> GetInstanceSettingsAsync(string condition, CancellationToken token)
        {
            this.transferLog.LogDebug("Preparing to retrieve the instance settings from the '{Host}' Relativity server.", this.connectionInfo.Host);

            var httpConnectionInfo = new HttpConnectionInfo(this.connectionInfo);
            // A new client is created for each query, and its timeout and retry limit come from
            // the constructor.
            var restClient = new RestClient(httpConnectionInfo, this.transferLog, this.timeoutSeconds, this.maxRetryAttempts);

            var query = new QueryDto
            {
                Query =
                {
                    Condition = condition,
                }
            };

            var content = SerializationHelper.SerializeToJson(query);
            var instanceSettingsResults = await restClient
                .RequestPostAsync<QueryResultSetDto<InstanceSettingDto>>(
                    "/relativity.rest/api/Relativity.Services.InstanceSetting.IInstanceSettingModule/Instance%20Setting%20Manager/QueryAsync",
                    content,
                    retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
                    (exception, timespan, context) =>
                    {
                        // Called before each retry with the failure and the chosen delay, and it
                        // only logs.
                        this.transferLog.LogError(exception, "Retry - {Timespan} - Failed to retrieve a single instance setting.", timespan);
                    },
                    code => "query instance settings",
                    code => string.Format(CultureInfo.CurrentCulture, CoreStrings.InstanceSettingHttpPostExceptionMessage, this.connectionInfo.Host),
                    token)
                .ConfigureAwait(false);
            // A failure is raised as an exception and not returned as empty, so callers cannot
            // mistake an error for a query that found no settings.
            if (!instanceSettingsResults.Success)
            {
                throw new TransferException(instanceSettingsResults.CreateExceptionMessage());
            }

            // Each result wraps the setting in an Artifact, and only that inner DTO is mapped.
            var results = instanceSettingsResults.Results
                .Select(x => CreateInstanceSetting(x.Artifact))
                .ToList();

            this.transferLog.LogDebug("Successfully retrieved {InstanceSettingsCount} instance settings from the '{Host}' Relativity server.", results.Count, this.connectionInfo.Host);
            return results;
        }

        /// <summary>
        /// Copies the seven DTO fields one to one into the public model, with no conversion or
        /// validation.
        /// </summary>
        private static InstanceSetting CreateInstanceSetting(InstanceSettingDto dto)
        {
            return new InstanceSetting
            {
                ArtifactId = dto.ArtifactId,
                Name = dto.Name,
                Description = dto.Description,
                InitialValue = dto.InitialValue,
                Machine = dto.Machine,
                Section = dto.Section,
                Value = dto.Value,
            };
        }
    }
}
