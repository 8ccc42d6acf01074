namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Net.Http;
    using System.Threading;
    using System.Threading.Tasks;

    using Polly;

    using Relativity.Transfer.Dto;

    /// <summary>
    /// Coordinates calls to the legacy "RestClient" of Kepler put forward into a useful building block.
    /// </summary>
    internal class InstanceSettingsLegacyKeplerRetriever : IInstanceSettingRetriever
    {
        private readonly double timeoutSeconds;

        private readonly int maxRetryAttempts;

        private readonly RelativityConnectionInfo connectionInfo;

        private readonly ITransferLog transferLog;

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSettingsLegacyKeplerRetriever" /> class.
        /// </summary>
        /// <param name="connectionInfo">The connection to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        public InstanceSettingsLegacyKeplerRetriever(RelativityConnectionInfo connectionInfo, ITransferLog transferLog)
            : this(connectionInfo, transferLog, 5, 300.0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSettingsLegacyKeplerRetriever"/> class.
        /// </summary>
        /// <param name="connectionInfo">The connection to Relativity.</param>
        /// <param name="transferLog">The transfer log.</param>
        /// <param name="maxRetryAttempts">The number of attempts to retry transient exceptions.</param>
        /// <param name="timeoutSeconds">The http timeout measured in seconds to bypass for every request.</param>
        public InstanceSettingsLegacyKeplerRetriever(RelativityConnectionInfo connectionInfo, ITransferLog transferLog, int maxRetryAttempts, double timeoutSeconds)
        {
            // The constructor does no null checks, so a null connection or log only fails when
            // GetAllAsync or GetSingleAsync is called.
            this.maxRetryAttempts = maxRetryAttempts;
            this.timeoutSeconds = timeoutSeconds;
            this.transferLog = transferLog;
            this.connectionInfo = connectionInfo;
        }

        /// <summary>
        /// Asynchronously gets all the instance settings.
        /// </summary>
        /// <param name="token">The cancellation token.</param>
        /// <returns>The <see cref="Task"/>.</returns>
        public async Task<IEnumerable<InstanceSetting>> GetAllAsync(CancellationToken token)
        {
            // Logged on every call. GetSingleAsync does not log this warning.
            this.transferLog.LogWarning("Attempt to access instance settings using a legacy way of accessing Kepler services.");
            // A null condition is sent as is, so the query carries no filter and returns every
            // setting.
            return await this.GetInstanceSettingsAsync(null, token).ConfigureAwait(false);
        }

        /// <summary>
        /// Gets the single instance setting.
        /// </summary>
        /// <param name="section">The instance setting section.</param>
        /// <param name="name">The instance setting name.</param>
        /// <param name="token">The cancellation token.</param>
        /// <returns>
        /// The <see cref="Task" />.
        /// </returns>
        public async Task<InstanceSetting> GetSingleAsync(string section, string name, CancellationToken token)
        {
            // Section and name are placed inside single quotes without escaping, so a value that
            // contains a quote changes the condition text. For example, section "A" and name "B"
            // give ('Section' IN ['A'] AND 'Name' IN ['B']).
            string formatCondition =
                $"{string.Format(CultureInfo.InvariantCulture, "('Section' IN ['{0}'] AND 'Name' IN ['{1}'])", section, name)}";
            // Only the first match is returned, and null comes back when the server returns no
            // rows.
            return (await this.GetInstanceSettingsAsync(formatCondition, token).ConfigureAwait(false)).FirstOrDefault();
        }

        /// <summary>
        /// Gets the instance settings bypassing optional condition.
        /// </summary>
        /// <param name="condition">The optional condition.</param>
        /// <param name="token">The cancellation token.</param>
        /// <returns>The <see cref="Task"/>.</returns>
        private async Task<IEnumerable<InstanceSetting>> GetInstanceSettingsAsync(string condition, CancellationToken token)
        {
            // A new client is built on each call, and nothing here is cached, so every call makes
            // a network round trip.
            this.transferLog.LogDebug("Preparing to retrieve the instance settings from the '{Host}' Relativity server.", this.connectionInfo.Host);

            // The order of the arguments differs from this constructor's: here the timeout comes
            // before the retry count.
            RestClient client = new RestClient(new HttpConnectionInfo(this.connectionInfo), this.transferLog, this.timeoutSeconds, this.maxRetryAttempts);
            const string url = "/relativity.rest/api/Relativity.Services.InstanceSetting.IInstanceSettingModule/Instance%20Setting%20Manager/QueryAsync";

            QueryDto queryDTO = new QueryDto { Query = { Condition = condition } };

            string body = SerializationHelper.SerializeToJson(queryDTO);

            // The delay grows as a power of two of the attempt number. Attempts 1, 2 and 3 wait 2,
            // 4 and 8 seconds. With the default of 5 retries the waits add up to 62 seconds.
            QueryResultSetDto<InstanceSettingDto> settings = await client
                    .RequestPostAsync<QueryResultSetDto<InstanceSettingDto>>(
                        url,
                        body,
                        retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
                        (exception, timespan, context) =>
                        {
                            // This log message says "single" even when GetAllAsync is the caller.
                            this.transferLog.LogError(exception, "Retry - {Timespan} - Failed to retrieve a single instance setting.", timespan);
                        },
                        code => "query instance settings",
                        code => string.Format(CultureInfo.CurrentCulture, Resources.CoreStrings.InstanceSettingHttpPostExceptionMessage, this.connectionInfo.Host, code),
                        token)
                    .ConfigureAwait(false);

            // A response that parses but reports failure is turned into a TransferException, so
            // callers never get a partial list.
            if (!settings.Success)
            {
                throw new TransferException(settings.CreateExceptionMessage());
            }

            // The list is built eagerly so that the count can be logged and the request is not
            // repeated on later enumeration.
            var instanceSettings = settings.Results.Select(x => CreateInstanceSetting(x.Artifact)).ToList();

            this.transferLog.LogDebug(
                "Successfully retrieved {InstanceSettingsCount} instance settings from the '{Host}' Relativity server.",
                instanceSettings.Count,
                this.connectionInfo.Host);

            return instanceSettings;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstanceSetting"/> class
        /// with data passed in <paramref name="dto"/> parameter.
        /// </summary>
        /// <param name="dto">The instance setting DTO.</param>
        /// <returns>An instance of <see cref="InstanceSetting"/> class.</returns>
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
                           Value = dto.Value
                       };
        }
    }
}
