/*
 * Groups the error policy and the completed-with-errors policy for one action.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	public class ActionErrorPolicy
	{
		public ErrorPolicy Error { get; set; }
		public CompleteWithErrorPolicy CompleteWithError { get; set; }
	}
}
