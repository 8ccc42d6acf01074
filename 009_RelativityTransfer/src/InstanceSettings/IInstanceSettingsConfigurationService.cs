namespace Relativity.Transfer.InstanceSettings
{
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Reads the transfer API's configuration from the instance settings of the Relativity instance.
	/// </summary>
	internal interface IInstanceSettingsConfigurationService
	{
		/// <summary>
		/// Gets the max allowed target data rate (MB/s), or null when the instance sets no limit.
		/// </summary>
		Task<uint?> GetMaxAllowedTargetDataRateMbpsAsync(CancellationToken token);

		/// <summary>
		/// Gets a value indicating whether the instance is a cloud instance.
		/// </summary>
		Task<bool> GetIsCloudInstanceAsync(CancellationToken token);
	}
}
