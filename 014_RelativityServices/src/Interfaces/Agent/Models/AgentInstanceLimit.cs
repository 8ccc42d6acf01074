namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// The agent instance limit types.
	/// </summary>
	public enum AgentInstanceLimit
	{
		/// <summary>
		/// Minimum number of instances of the agent that should always be running
		/// in the environment.
		/// </summary>
		MinPerEnvironment = 1,

		/// <summary>
		/// Maximum number of instances of the agent in the environment.
		/// </summary>
		MaxPerEnvironment = 2,

		/// <summary>
		/// Minimum number of agent instances on each server in the same resource pool as the agent.
		/// </summary>
		MinPerResourcePool = 3,

		/// <summary>
		/// Minimum number of agent instances on each server in the environment.
		/// </summary>
		MinPerServer = 4,

		/// <summary>
		/// Maximum number of agent instances on each server in the environment.
		/// </summary>
		MaxPerServer = 5,

		/// <summary>
		/// Values are explicit, from 1 to 6, so the stored number of each limit type does not
		/// depend on member order.
		/// </summary>
		LastPerEnvironment = 6
	}
}
