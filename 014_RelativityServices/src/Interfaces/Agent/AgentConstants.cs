namespace Relativity.Services.Interfaces.Agent
{
	/// <summary>
	/// Provides constants for the Agent Service
	/// </summary>
	public class AgentConstants
	{
		/// <summary>
		/// The object manager module prefix.
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.Agents";

		/// <summary>
		/// The service module name.
		/// </summary>
		public const string SERVICE_MODULE_NAME = "Agent Module";

		/// <summary>
		/// The service name.
		/// </summary>
		public const string SERVICE_NAME = "Agent Manager";

		/// <summary>
		/// The service route.
		/// </summary>
		public const string SERVICE_ROUTE = "agents";
		
		/// <summary>
		/// Contains Base URL info used in managers.
		/// </summary>
		public const string BASE_SERVICE_ROUTE = "workspace/{workspaceID:int}/agents";

		/// <summary>
		/// String route paramater for AgentArtifactID.
		/// </summary>
		public const string AGENT_ID_STRING = "agentID";
	}
}
