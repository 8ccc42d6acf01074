namespace Relativity.Transfer.InstanceSettings
{
	/// <summary>
	/// Represents TAPI instance settings values.
	/// </summary>
	internal class InstanceSettingsConfiguration
	{
		/// <summary>
		/// Gets or sets a value indicating whether this Relativity instance is a cloud instance.
		/// </summary>
		public bool IsCloudInstance { get; set; }

		/// <summary>
		/// Gets or sets the max allowed target data rate (MB/s) for asynchronous data transfer.
		/// Evaluate as optional.
		/// </summary>
		public uint? MaxAllowedTargetDataRateMbpsAsync { get; set; }
	}
}
