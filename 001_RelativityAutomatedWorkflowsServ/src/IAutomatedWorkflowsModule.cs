using Relativity.Kepler.Services;

namespace Relativity.AutomatedWorkflows.Services.Interfaces
{
	/// <summary>
	/// The automated workflows module: its route prefix leads the routes of this namespace's services, and the hub of their long-running calls is named after it.
	/// </summary>
	[ServiceModule(Constants.AUTOMATED_WORKFLOWS_MODULE_NAME)]
	[RoutePrefix(Constants.AUTOMATED_WORKFLOWS_MODULE_ROUTE)]
	public interface IAutomatedWorkflowsModule
	{
	}
}
