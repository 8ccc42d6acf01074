/*
 * Contract for registering an action definition, described by a request body, in a given
 * workspace.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.ActionProcessing
{
	using System.Threading.Tasks;

	using Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions;

	public interface IActionProcessor
	{
		Task RegisterActionAsync(int workspaceID, RegisterActionBody body);
	}
}
