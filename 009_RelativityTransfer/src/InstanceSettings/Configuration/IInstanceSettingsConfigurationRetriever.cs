namespace Relativity.Transfer.InstanceSettings.Configuration
{
	using System.Threading;
	using System.Threading.Tasks;

	/// <summary>
	/// Reads the whole transfer API configuration from one source (the Kepler endpoint or the Web API).
	/// </summary>
	internal interface IInstanceSettingsConfigurationRetriever
	{
		Task<InstanceSettingsConfiguration> GetConfigurationAsync(CancellationToken token);
	}
}
