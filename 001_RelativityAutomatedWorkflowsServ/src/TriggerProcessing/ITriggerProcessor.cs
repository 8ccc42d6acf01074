/*
 * Trigger-side processing contract mirroring the service's trigger methods: register a trigger
 * definition in a workspace, or send a state and inputs for an existing trigger ID.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.TriggerProcessing
{
	using System.Threading.Tasks;

    using Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers;

    public interface ITriggerProcessor
	{
        Task RegisterTriggerAsync(int workspaceID, RegisterTriggerBody body);

        Task SendTriggerAsync(int workspaceID, string triggerID, SendTriggerBody body);
	}
}
