namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the mechanism for target rate throttling operations.
	/// </summary>
	public interface ITargetRateThrottler
	{
		/// <summary>
		/// Throttles the target transfer rate with the given client configuration.
		/// </summary>
		/// <param name="configuration">
		/// The client configuration to be altered.
		/// </param>
		void ThrottleToMaxAllowedValue(ClientConfiguration configuration);

		/// <summary>
		/// Throttles the target transfer rate value with the given target rate.
		/// </summary>
		/// <param name="targetRateMbps">
		/// The target transfer rate in Mbps to be throttled.
		/// </param>
		/// <returns>
		/// The throttled target transfer rate in Mbps. If no throttling was applied
		/// then value provided by <paramref name="targetRateMbps"/> should be returned.
		/// Otherwise a throttled value will be returned that has been altered.
		/// </returns>
		int ThrottleToMaxAllowedValue(int targetRateMbps);
	}
}
