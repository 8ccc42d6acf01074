namespace Relativity.Logging.Configuration.Serilog
{
	/// <summary>
	/// Chooses the configuration reader for a set of logger options.
	/// </summary>
	public interface ICreateConfigurationReader
	{
		IReadConfiguration GetReader(LoggerOptions options);
	}
}
