namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// Reads the XML logging config file.
	/// </summary>
	public interface IReadFile : IReadConfigurationParts
	{
		void ReadFile();

		bool GetEnabled();

		int GetPollingInterval();

		MasterLoggingConfiguration LoggingSetting { get; }
	}
}
