/*
 * Public web service contract for managing workflow triggers and actions within a workspace; every
 * method is an HTTP POST whose route carries the workspace ID, and implementations must be
 * disposable.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces
{
	using System;
	using System.Threading.Tasks;

	using Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions;
	using Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers;
	using Relativity.Kepler.Services;

	/// <summary>
	/// Routes combine the "Service" prefix with each method's template, so registering a trigger in
	/// workspace 1015 posts to Service/workspace/1015/RegisterTriggerAsync; the int constraint
	/// means non-numeric workspace segments do not match.
	/// </summary>
	[Kepler.Services.ServiceAudience(Audience.Public)]
	[Kepler.Services.RoutePrefix(Constants.AUTOMATED_WORKFLOWS_SERVICE_ROUTE)]
	[Kepler.Services.WebService(Constants.AUTOMATED_WORKFLOWS_SERVICE_NAME)]
	public interface IAutomatedWorkflowsService : IDisposable
    {
		/// <summary>
		/// Create a new response trigger
		/// </summary>
		[HttpPost]
		[Kepler.Services.Route("workspace/{workspaceID:int}/RegisterTriggerAsync")]
		Task RegisterTriggerAsync(int workspaceID, RegisterTriggerBody body);

		/// <summary>
		/// Trigger a response trigger 
		/// </summary>
		[HttpPost]
		[Kepler.Services.Route("workspace/{workspaceID:int}/SendTriggerAsync")]
		Task SendTriggerAsync(int workspaceID, string triggerID, SendTriggerBody body);

		/// <summary>
		/// Create a new action
		/// </summary>
		[HttpPost]
		[Kepler.Services.Route("workspace/{workspaceID:int}/RegisterActionAsync")]
		Task RegisterActionAsync(int workspaceID, RegisterActionBody body);
	}
}
