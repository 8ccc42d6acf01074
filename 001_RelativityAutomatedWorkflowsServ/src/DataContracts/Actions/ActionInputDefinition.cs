/*
 * Describes one input an action asks for: its label, ID, optional UI element type, and the sources
 * its values come from.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	using System.Collections.Generic;

	public class ActionInputDefinition
	{
		public string Label { get; set; }

		public string ID { get; set; }

		public UIElementType? UIElementType { get; set; }

		public IEnumerable<ActionInputSource> ActionInputSources { get; set; }
	}
}
