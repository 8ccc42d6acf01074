namespace Relativity.Logging.Configuration.Serilog
{
	/// <summary>
	/// Makes the manager that turns a logging configuration into Serilog rules and sinks.
	/// </summary>
	internal interface ICreateSerilogConfigurationManager
	{
		SerilogConfigManager GetManager(LoggerOptions options, LogConfiguration configuration);
	}
}
