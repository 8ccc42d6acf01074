using Relativity.Kepler.Services;

namespace Relativity.Services.Interfaces.Agent
{
	/// <summary>
	/// The agent module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(AgentConstants.SERVICE_MODULE_NAME)]
	[RoutePrefix(AgentConstants.MODULE_PREFIX)]
	public interface IAgentModule
	{
	}
}
