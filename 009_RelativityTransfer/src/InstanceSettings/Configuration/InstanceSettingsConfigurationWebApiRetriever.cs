namespace Relativity.Transfer.InstanceSettings.Configuration
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Builds the configuration from the instance settings the legacy Web API returns: the cloud flag
	/// (<see cref="InstanceSettingService.GetCloudInstanceAsync"/>) and the max allowed target data rate
	/// (<see cref="GlobalInstanceSettings"/>).
	/// </summary>
	internal class InstanceSettingsConfigurationWebApiRetriever : IInstanceSettingsConfigurationRetriever
	{
		private readonly ITransferLog transferLog;
		private readonly IInstanceSettingService instanceSettingService;

		public InstanceSettingsConfigurationWebApiRetriever(ITransferLog transferLog, IInstanceSettingService instanceSettingService)
		{
			this.transferLog = transferLog ?? throw new ArgumentNullException(nameof(transferLog));
			this.instanceSettingService = instanceSettingService ?? throw new ArgumentNullException(nameof(instanceSettingService));
		}

		public async Task<InstanceSettingsConfiguration> GetConfigurationAsync(CancellationToken token)
		{
			// A missing or unparsable value reads as "not cloud" and "no limit"; so does a negative rate.
			bool cloudInstance = await this.instanceSettingService.GetCloudInstanceAsync(token).ConfigureAwait(false);
			int? maxRate = await new GlobalInstanceSettings(this.instanceSettingService, this.transferLog).GetMaxAllowedTargetDataRateMbpsAsync().ConfigureAwait(false);
			var configuration = new InstanceSettingsConfiguration
			{
				IsCloudInstance = cloudInstance,
				MaxAllowedTargetDataRateMbpsAsync = maxRate >= 0 ? (uint?)maxRate : null
			};

			this.transferLog.LogDebug(
				"Instance settings read via WebAPI: cloud instance {CloudInstance}, max allowed target data rate {MaxRate}.",
				configuration.IsCloudInstance,
				configuration.MaxAllowedTargetDataRateMbpsAsync);
			return configuration;
		}
	}
}
