/*
 * Gets the transfer configuration in one REST call and maps the answer to an
 * InstanceSettingsConfiguration. It is one of two retrievers: this one posts to the configuration
 * endpoint, and a null answer is passed up as null rather than turned into defaults.
 */
namespace Relativity.Transfer.InstanceSettings.Configuration
{
	using System;
	using System.Globalization;
	using System.Threading;
	using System.Threading.Tasks;

	using Relativity.Transfer.Dto;
	using Relativity.Transfer.Resources;

	/// <summary>
	/// Reads the configuration in one call from the transfer API's configuration endpoint, which older
	/// instances do not have (the configuration service then falls back to the Web API).
	/// </summary>
	internal class InstanceSettingsConfigurationKeplerRetriever : IInstanceSettingsConfigurationRetriever
	{
		/// <summary>
		/// "%20" is the URL encoding of the space in the service's name.
		/// </summary>
		internal const string Endpoint = "/relativity.rest/api/Relativity.DataTransfer.Legacy.SDK.ImportExport.V1.IImportExportModule/TAPI%20Configuration%20Service/GetConfigurationAsync";

		private readonly ITransferLog transferLog;
		private readonly RelativityConnectionInfo connectionInfo;
		private readonly IRestClient restClient;

		public InstanceSettingsConfigurationKeplerRetriever(ITransferLog transferLog, RelativityConnectionInfo connectionInfo, IRestClient restClient)
		{
			// All three dependencies are required, and a null one fails at construction rather
			// than on the first call.
			this.transferLog = transferLog ?? throw new ArgumentNullException(nameof(transferLog));
			this.connectionInfo = connectionInfo ?? throw new ArgumentNullException(nameof(connectionInfo));
			this.restClient = restClient ?? throw new ArgumentNullException(nameof(restClient));
		}

		public async Task<InstanceSettingsConfiguration> GetConfigurationAsync(CancellationToken token)
		{
			// "{}" is an empty JSON object, since the operation takes no arguments. Retries wait
			// 2^attempt seconds (2 s, 4 s, 8 s, and so on), and each retry is logged with its
			// delay.
			InstanceSettingsConfigurationDto dto = await this.restClient.RequestPostAsync<InstanceSettingsConfigurationDto>(
				Endpoint,
				"{}",
				retryAttempt => TimeSpan.FromSeconds(Math.Pow(2, retryAttempt)),
				(exception, timespan, context) => this.transferLog.LogError(exception, "Retry - {Timespan} - Failed to retrieve the TAPI instance settings configuration.", timespan),
				code => "query TAPI instance settings configuration",
				code => string.Format(CultureInfo.CurrentCulture, CoreStrings.InstanceSettingHttpPostExceptionMessage, this.connectionInfo.Host),
				token).ConfigureAwait(false);
			// A null answer gives a null configuration, and the caller has to handle it.
			if (dto == null)
			{
				return null;
			}

			// Only the cloud flag and the rate limit are copied. The rate stays null when the
			// server gives no limit.
			return new InstanceSettingsConfiguration
			{
				IsCloudInstance = dto.IsCloudInstance,
				MaxAllowedTargetDataRateMbpsAsync = dto.TapiMaxAllowedTargetDataRateMbps
			};
		}
	}
}
