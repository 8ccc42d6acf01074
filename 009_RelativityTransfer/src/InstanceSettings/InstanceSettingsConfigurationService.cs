/*
 * Reads instance settings by always querying the Kepler retriever first and choosing a source from
 * the outcome. A Kepler exception or a null result falls back to the WebAPI retriever, and a
 * successful Kepler result is still discarded for WebAPI when the toggle is on. Both public
 * getters share that path. The data rate getter turns any failure into null, which its log message
 * treats as unlimited, while the cloud flag getter lets WebAPI failures propagate. No result is
 * cached, so each call queries again.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Transfer.InstanceSettings.Configuration;

namespace Relativity.Transfer.InstanceSettings
{
	/// <inheritdoc cref="IInstanceSettingsConfigurationService" />
	internal class InstanceSettingsConfigurationService : IInstanceSettingsConfigurationService
	{
		private readonly IToggle useWebAbiToggle;
		private readonly IInstanceSettingsConfigurationRetriever webApiConfigurationRetriever;
		private readonly IInstanceSettingsConfigurationRetriever keplerConfigurationRetriever;
		private readonly ITransferLog transferLog;

		public InstanceSettingsConfigurationService(
			ITransferLog transferLog,
			IToggle useWebAbiToggle,
			IInstanceSettingsConfigurationRetriever webApiConfigurationRetriever,
			IInstanceSettingsConfigurationRetriever keplerConfigurationRetriever)
		{
			this.transferLog = transferLog;
			this.useWebAbiToggle = useWebAbiToggle;
			this.webApiConfigurationRetriever = webApiConfigurationRetriever;
			this.keplerConfigurationRetriever = keplerConfigurationRetriever;
		}

		/// <inheritdoc />
		public async Task<uint?> GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken token)
		{
			try
			{
				InstanceSettingsConfiguration configuration = await this.GetConfigurationAsync(token).ConfigureAwait(false);
				return configuration.MaxAllowedTargetDataRateMbpsAsync;
			}
			catch (Exception e)
			{
				// Every exception, including cancellation and a failure of the WebAPI fallback, is
				// logged and turned into null instead of being rethrown.
				this.transferLog.LogError(e, "Error while retrieving max allowed target data rate setting from Relativity. Max allowed target data rate for transfer set to unlimited.");
				return null;
			}
		}

		/// <inheritdoc />
		public async Task<bool> GetIsCloudInstanceAsync(CancellationToken token)
		{
			// Unlike the data rate getter, nothing is caught here, so a WebAPI failure that
			// follows a Kepler failure reaches the caller.
			InstanceSettingsConfiguration configuration = await this.GetConfigurationAsync(token).ConfigureAwait(false);
			return configuration.IsCloudInstance;
		}

		private async Task<InstanceSettingsConfiguration> GetConfigurationAsync(CancellationToken token)
		{
			ConfigurationRetrieverResult resultViaKepler = await this.GetConfigurationViaKeplerAsync(token).ConfigureAwait(false);
			if (!resultViaKepler.IsSuccess)
			{
				this.transferLog.LogInformation("TAPI Instance Settings configuration Kepler endpoint does not exist or failed to return a result. Using WebAPI fallback.");
				return await this.GetConfigurationViaWebApiAsync(token).ConfigureAwait(false);
			}

			// Checked only after a successful Kepler call, so with the toggle on both sources are
			// queried on every request.
			if (this.useWebAbiToggle.Value)
			{
				this.transferLog.LogInformation("Configuration requests obtaining TAPI Instance Settings via WebAPI.");
				return await this.GetConfigurationViaWebApiAsync(token).ConfigureAwait(false);
			}

			this.transferLog.LogDebug("TAPI Instance Settings configuration Kepler endpoint was used.");
			return resultViaKepler.Configuration;
		}

		private async Task<InstanceSettingsConfiguration> GetConfigurationViaWebApiAsync(CancellationToken token)
		{
			return await this.webApiConfigurationRetriever.GetConfigurationAsync(token).ConfigureAwait(false);
		}

		private async Task<ConfigurationRetrieverResult> GetConfigurationViaKeplerAsync(CancellationToken token)
		{
			try
			{
				InstanceSettingsConfiguration configuration = await this.keplerConfigurationRetriever.GetConfigurationAsync(token).ConfigureAwait(false);
				return new ConfigurationRetrieverResult { Configuration = configuration };
			}
			catch (Exception ex)
			{
				// do not want to just throw and prevent reading configuration from WebAPI
				this.transferLog.LogWarning(ex, "Kepler for querying TAPI Instance Settings configuration failed with en error.");
				// Configuration stays null here, so IsSuccess is false and the caller switches to
				// WebAPI.
				return new ConfigurationRetrieverResult { Exception = ex };
			}
		}

		private class ConfigurationRetrieverResult
		{
			public InstanceSettingsConfiguration Configuration { get; set; }

			public Exception Exception { get; set; }

			/// <summary>
			/// Success is judged only by a non-null configuration, so a Kepler retriever that
			/// returns null without throwing also triggers the WebAPI fallback.
			/// </summary>
			public bool IsSuccess => this.Configuration != null;
		}
	}
}
