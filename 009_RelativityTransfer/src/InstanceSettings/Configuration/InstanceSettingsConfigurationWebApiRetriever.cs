namespace Relativity.Transfer.InstanceSettings.Configuration
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Builds the configuration from the instance settings the legacy Web API returns: the cloud flag
	/// (Relativity.Core/CloudInstance) and the max allowed target data rate
	/// (Relativity.DataTransfer/TapiMaxAllowedTargetDataRateMbps).
	/// </summary>
	internal class InstanceSettingsConfigurationWebApiRetriever : IInstanceSettingsConfigurationRetriever
	{
		private const string DataTransferSection = "Relativity.DataTransfer";
		private const string MaxAllowedTargetDataRateSetting = "TapiMaxAllowedTargetDataRateMbps";

		private readonly ITransferLog transferLog;
		private readonly IInstanceSettingRetriever instanceSettingRetriever;

		public InstanceSettingsConfigurationWebApiRetriever(ITransferLog transferLog, IInstanceSettingRetriever instanceSettingRetriever)
		{
			this.transferLog = transferLog ?? throw new ArgumentNullException(nameof(transferLog));
			this.instanceSettingRetriever = instanceSettingRetriever ?? throw new ArgumentNullException(nameof(instanceSettingRetriever));
		}

		public async Task<InstanceSettingsConfiguration> GetConfigurationAsync(CancellationToken token)
		{
			InstanceSetting cloudInstance = await this.instanceSettingRetriever
				.GetSingleAsync(InstanceSettingService.CloudInstanceSectionName, InstanceSettingService.CloudInstanceName, token)
				.ConfigureAwait(false);
			InstanceSetting maxRate = await this.instanceSettingRetriever
				.GetSingleAsync(DataTransferSection, MaxAllowedTargetDataRateSetting, token)
				.ConfigureAwait(false);

			// A missing or unparsable value reads as "not cloud" and "no limit".
			var configuration = new InstanceSettingsConfiguration
			{
				IsCloudInstance = cloudInstance != null && bool.TryParse(cloudInstance.Value, out bool isCloud) && isCloud,
				MaxAllowedTargetDataRateMbpsAsync = maxRate != null && uint.TryParse(maxRate.Value, out uint rate) ? rate : (uint?)null
			};

			this.transferLog.LogDebug(
				"Instance settings read via WebAPI: cloud instance {CloudInstance}, max allowed target data rate {MaxRate}.",
				configuration.IsCloudInstance,
				configuration.MaxAllowedTargetDataRateMbpsAsync);
			return configuration;
		}
	}
}
