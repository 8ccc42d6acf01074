namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// A source of the logging configuration (file, database, both, or none).
	/// </summary>
	public interface IReadConfiguration
	{
		LogConfiguration ReadConfiguation();
	}
}
