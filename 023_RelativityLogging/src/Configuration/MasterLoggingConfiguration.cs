namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// The config file's masterLoggingConfiguration attribute: whether the file itself or the
	/// EDDSLogging database holds the configuration.
	/// </summary>
	public enum MasterLoggingConfiguration
	{
		Unknown = 0,
		File = 1,
		EDDS = 2
	}
}
