namespace Relativity.Transfer.Validator
{
	using System;
	using System.Globalization;
	using System.Threading;
	using Relativity.Transfer.InstanceSettings;
	using Relativity.Transfer.Resources;

	/// <summary>
	/// Validate the client's configuration against instance's configuration.
	/// </summary>
	internal sealed class TargetRateValidator : ITargetRateValidator
	{
		/// <summary>
		/// Instance settings configuration service <see cref="IInstanceSettingsConfigurationService"/>.
		/// </summary>
		private readonly IInstanceSettingsConfigurationService instanceSettingsConfigurationService;

		/// <summary>
		/// The logger to use.
		/// </summary>
		private readonly ITransferLog logger;

		/// <summary>
		/// Initializes a new instance of the <see cref="TargetRateValidator"/> class.
		/// </summary>
		/// <param name="instanceSettingsConfigurationService">Relativity instance configuration service.</param>
		/// <param name="log">Logger which will be utilized.</param>
		public TargetRateValidator(IInstanceSettingsConfigurationService instanceSettingsConfigurationService, ITransferLog log)
		{
			this.instanceSettingsConfigurationService = instanceSettingsConfigurationService;
			this.logger = log;
		}

		/// <inheritdoc />
		public void Validate(ClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			this.Validate(configuration.MinDataRateMbps, configuration.TargetDataRateMbps);
		}

		/// <inheritdoc />
		public void Validate(int minRateMbps, int targetRateMbps)
		{
			// Both rates must be zero or more; zero is allowed.
			if (minRateMbps < 0)
			{
				throw new ArgumentOutOfRangeException(CoreStrings.MinDataRateBelowZeroExceptionMessage);
			}

			if (targetRateMbps < 0)
			{
				throw new ArgumentOutOfRangeException(CoreStrings.TargetDataRateBelowZeroExceptionMessage);
			}

			// Blocks the calling thread on the settings lookup; a null result means the server
			// sets no maximum rate.
			uint? maxRateMbps = this.instanceSettingsConfigurationService.GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken.None).Result;
			if (maxRateMbps != null)
			{
				// Widening to long lets the comparison with the nullable uint happen without
				// truncation or sign trouble; the minimum is already known to be non-negative
				// here.
				long minRateMbpsKPluses = minRateMbps; // Cast from int to long

				// Only the minimum rate is checked against the maximum, so a target rate above it
				// passes this check. For example, min 50 with max 40 throws, while min 10 and
				// target 500 pass.
				if (minRateMbpsKPluses > maxRateMbps)
				{
					throw new ArgumentOutOfRangeException(string.Format(CultureInfo.CurrentCulture, CoreStrings.MinDataRateOverMaxAllowedValueExceptionMessage, maxRateMbps));
				}
			}
			else
			{
				// A missing maximum is not an error, so validation passes after only this warning.
				this.logger.LogWarning("Max allowed target data rate is not set. Client data transfer rate is unlimited.");
			}
		}
	}
}
