/*
 * Identifies an object used as an input source, with an optional condition string.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	public class ActionInputObject
	{
		public string Guid { get; set; }

		public string Condition { get; set; }
	}
}
