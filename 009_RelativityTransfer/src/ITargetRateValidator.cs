namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the mechanism for target rate validation operations.
	/// </summary>
	public interface ITargetRateValidator
	{
		/// <summary>
		/// Validates both minimum and target transfer rates.
		/// </summary>
		/// <param name="minRateMbps">
		/// The minimum transfer rate in megabytes per second.
		/// </param>
		/// <param name="targetRateMbps">
		/// The target transfer rate in megabytes per second.
		/// </param>
		void Validate(int minRateMbps, int targetRateMbps);

		/// <summary>
		/// Validates <see cref="ClientConfiguration.MinDataRateMbps"/> and <see cref="ClientConfiguration.TargetDataRateMbps"/>
		/// of a given <paramref name="configuration"/>.
		/// </summary>
		/// <param name="configuration">
		/// The client configuration to be validated.
		/// </param>
		/// <exception cref="System.ArgumentNullException">
		/// <paramref name="configuration"/> is <c>null</c>.
		/// </exception>
		/// <exception cref="ConfigurationForbiddenException">
		/// Raised when <paramref name="configuration"/> is more than allowed.
		/// </exception>
		void Validate(ClientConfiguration configuration);
	}
}
