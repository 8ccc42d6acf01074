namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers
{
	/// <summary>
	/// Represents input by user for response trigger
	/// </summary>
	public class TriggerInput
	{
		/// <summary>
		/// Id of input item
		/// </summary>
		public string ID { get; set; }

		/// <summary>
		/// Value of input item
		/// </summary>
		public string Value { get; set; }
	}
}
