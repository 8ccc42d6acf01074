namespace Relativity.Transfer
{
	using System.Threading.Tasks;

	/// <summary>
	/// Defines a service to get overall instance-level settings
	/// </summary>
	internal interface IGlobalInstanceSettings
	{
		/// <summary>
		/// Gets the maximum allowed data-rate (MbPS) defined on the instance.
		/// </summary>
		/// <returns>The maximum allowed data-rate defined on the instance.</returns>
		Task<int?> GetMaxAllowedTargetDataRateMbpsAsync();
	}
}
