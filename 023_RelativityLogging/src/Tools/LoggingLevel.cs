namespace Relativity.Logging.Tools
{
	/// <summary>
	/// The lowest level a rule lets through. The names are the config file's loggingLevel values
	/// and the numbers the database's; they line up with Serilog's levels.
	/// </summary>
	public enum LoggingLevel
	{
		Verbose = 0,
		Debug = 1,
		Information = 2,
		Warning = 3,
		Error = 4,
		Fatal = 5
	}
}
