namespace Relativity.Logging.Configuration.EDDS
{
	/// <summary>
	/// Reads the logging configuration from the EDDSLogging database.
	/// </summary>
	public interface IReadDatabase : IReadConfigurationParts
	{
		bool IsConnectionHealthy { get; }
	}
}
