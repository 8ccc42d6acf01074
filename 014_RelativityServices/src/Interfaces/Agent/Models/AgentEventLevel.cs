namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// Specifies the level of the agent event. Less specific levels contain
	/// less severe events.
	/// </summary>
	public enum AgentEventLevel
	{
		/// <summary>
		/// Lower numbers are more severe: Error 1, Warning 2, Informational 3.
		/// </summary>
		Error = 1,

		Warning = 2,

		Informational = 3
	}
}
