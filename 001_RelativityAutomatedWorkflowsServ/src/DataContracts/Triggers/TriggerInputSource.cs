namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers
{
	using System.Collections.Generic;

	/// <summary>
	/// Values must be unique within one input; Children may be one level deep only, and a child
	/// takes its parent's label.
	/// </summary>
	public class TriggerInputSource
	{
		/// <summary>
		/// Label of input source
		/// </summary>
		public string Label { get; set; }

		/// <summary>
		/// Input source value
		/// </summary>
		public string Value { get; set; }

		/// <summary>
		/// Children inputs
		/// </summary>
		public IEnumerable<TriggerInputDefinition> Children { get; set; }
	}
}
