namespace Relativity.Logging.Configuration.Interface
{
	/// <summary>
	/// Writes the rules and configurations of the logging database.
	/// </summary>
	public interface IWriteConfigurationsParts
	{
		void EnsureRule(Rule rule);

		void DeleteRule(Rule rule);

		void EnsureConfiguration(Configuration config);

		void DeleteConfiguration(Configuration config);
	}
}
