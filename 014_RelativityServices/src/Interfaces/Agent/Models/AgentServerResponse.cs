using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Agent.Models
{
	/// <summary>
	/// Shows information about the server an Agent is running upon.
	/// </summary>
	public class AgentServerResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the Server Type of the agent.
		/// </summary>
		public string Type { get; set; }

		/// <summary>
		/// Gets or sets the number of cores the agent's are running across.
		/// </summary>
		public int ProcessorCores { get; set; }

		/// <summary>
		/// Gets or sets the number of agents running on this server.
		/// </summary>
		public int NumberOfAgents { get; set; }
	}
}
