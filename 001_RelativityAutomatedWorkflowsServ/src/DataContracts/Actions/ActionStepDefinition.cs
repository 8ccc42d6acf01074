/*
 * One step of an action: optional conditions, the step type, the HTTP call it makes, and the
 * completion triggers it defines.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	using System.Collections.Generic;

	public class ActionStepDefinition
	{
		public string[] Conditions { get; set; }
		public ActionStepType? Type { get; set; }
		public ActionStepHttp Http { get; set; }
		public IEnumerable<ActionStepCompletionTrigger> Triggers { get; set; }
	}
}
