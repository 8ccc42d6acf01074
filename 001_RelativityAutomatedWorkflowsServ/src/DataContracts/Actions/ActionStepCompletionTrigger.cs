/*
 * Describes a trigger raised as an action step finishes: its label and ID, whether it can be
 * chosen as an initial trigger, its inputs, and the state strings it can report.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	using System.Collections.Generic;

	using Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers;

	public class ActionStepCompletionTrigger
	{
		public string Label { get; set; }

		public string ID { get; set; }

		public bool SelectableAsInitialTrigger { get; set; }

		public IEnumerable<TriggerInput> TriggerInputs { get; set; }

		public string[] States { get; set; }
	}
}
