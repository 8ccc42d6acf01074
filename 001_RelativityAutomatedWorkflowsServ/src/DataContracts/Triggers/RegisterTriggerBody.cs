/*
 * Request body for registering a trigger; when the caller omits them, inputs default to an empty
 * list and states default to all three known trigger states.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers
{
	using System.Collections.Generic;

	public class RegisterTriggerBody
	{
		private static readonly string[] DEFAULT_TRIGGER_STATES = { TriggerState.Complete, TriggerState.CompleteWithErrors, TriggerState.Error };

		public string Label { get; set; }

		public string ID { get; set; }

		public IEnumerable<TriggerInputDefinition> Inputs { get; set; } = new List<TriggerInputDefinition>();

		/// <summary>
		/// Cloning gives each instance its own array, so code that casts States back to string[]
		/// and edits it cannot alter the shared default.
		/// </summary>
		public IEnumerable<string> States { get; set; } = (string[])DEFAULT_TRIGGER_STATES.Clone();

		public bool SelectableAsInitialTrigger { get; set; } = false;
	}
}
