using System.Collections.Generic;

namespace Relativity.Logging.Configuration
{
	/// <summary>
	/// The parts a configuration is made of, as the file and the database readers both give them.
	/// </summary>
	public interface IReadConfigurationParts
	{
		List<Sink> GetAllSinks();

		List<Rule> GetAllRules();

		List<Configuration> GetAllConfigurations();
	}
}
