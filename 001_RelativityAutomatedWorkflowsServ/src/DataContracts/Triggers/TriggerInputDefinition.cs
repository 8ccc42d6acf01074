namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers
{
	using System.Collections.Generic;

	/// <summary>
	/// Inputs within a trigger must have unique IDs; Dropdown and MultiCheckbox take their choices
	/// from TriggerInputSources.
	/// </summary>
	public class TriggerInputDefinition
	{
		/// <summary>
		/// Label of input item
		/// </summary>
		public string Label { get; set; }

		/// <summary>
		/// ID of input item
		/// </summary>
		public string ID { get; set; }

		/// <summary>
		/// Type of UI element to use
		/// </summary>
		public UIElementType? UIElementType { get; set; }

		/// <summary>
		/// Input values
		/// </summary>
		public IEnumerable<TriggerInputSource> TriggerInputSources { get; set; }
	}
}
