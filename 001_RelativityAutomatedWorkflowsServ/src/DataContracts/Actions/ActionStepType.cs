/*
 * Kinds of action step: a plain RPC call or a long-running one.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	public enum ActionStepType
	{
		RPC,
		LongRunningRPC
	}
}
