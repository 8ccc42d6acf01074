/*
 * Hands out a new SerilogConfigManager, built from the given logger options and log configuration,
 * on every call.
 */
namespace Relativity.Logging.Configuration.Serilog
{
	/// <inheritdoc />
	internal class SerilogConfigManagerFactory : ICreateSerilogConfigurationManager
	{
		public SerilogConfigManager GetManager(LoggerOptions options, LogConfiguration configuration)
		{
			return new SerilogConfigManager(options, configuration);
		}
	}
}
