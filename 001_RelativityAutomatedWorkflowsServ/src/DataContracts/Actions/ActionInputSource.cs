/*
 * One selectable source for an action input: a label, a value, and an optional object reference.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	public class ActionInputSource
	{
		public string Label { get; set; }

		public string Value { get; set; }

		public ActionInputObject Object { get; set; }
	}
}
