/*
 * Caps a requested target data rate at the maximum allowed by instance settings, and logs a
 * warning when it lowers the value. The configuration overload writes the capped rate back into
 * the ClientConfiguration by way of the integer overload.
 */
using Relativity.Transfer.InstanceSettings;
using Relativity.Transfer.Resources;
using System;
using System.Globalization;
using System.Threading;

// ReSharper disable once CheckNamespace
namespace Relativity.Transfer.Validator
{
	internal class TargetRateThrottler : ITargetRateThrottler
	{
		private readonly IInstanceSettingsConfigurationService instanceSettingsConfigurationService;

		private readonly ITransferLog logger;

		public TargetRateThrottler(IInstanceSettingsConfigurationService instanceSettingsConfigurationService, ITransferLog log)
		{
			this.instanceSettingsConfigurationService = instanceSettingsConfigurationService;
			this.logger = log;
		}

		public void ThrottleToMaxAllowedValue(ClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			configuration.TargetDataRateMbps = this.ThrottleToMaxAllowedValue(configuration.TargetDataRateMbps);
		}

		public int ThrottleToMaxAllowedValue(int targetRateMbps)
		{
			// This blocks on the async settings lookup. A null result means no limit is
			// configured, so the requested rate passes through unchanged.
			uint? maxAllowedDataTransferRateMb = this.instanceSettingsConfigurationService.GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken.None).Result;

			// ReSharper disable once InvertIf
			if (maxAllowedDataTransferRateMb.HasValue && targetRateMbps > maxAllowedDataTransferRateMb)
			{
				var errorMessage = string.Format(CultureInfo.CurrentCulture, CoreStrings.TargetDataRateOverMaxAllowedValueExceptionMessage, maxAllowedDataTransferRateMb);
				this.logger.LogWarning(errorMessage);
				// For example, a request of 500 with a maximum of 300 returns 300. A request of
				// exactly 300 returns unchanged below, since only a strictly greater value is
				// capped.
				return (int)maxAllowedDataTransferRateMb.Value;
			}

			return targetRateMbps;
		}
	}
}
