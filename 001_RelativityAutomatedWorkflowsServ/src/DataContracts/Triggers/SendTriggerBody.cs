/*
 * Request body for firing a trigger: the reported state plus input ID/value pairs.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers
{
	using System.Collections.Generic;

	public class SendTriggerBody
	{
		public IEnumerable<TriggerInput> Inputs { get; set; }

		public string State { get; set; }
	}
}
