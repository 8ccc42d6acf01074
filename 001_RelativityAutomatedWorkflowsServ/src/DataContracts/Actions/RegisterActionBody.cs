/*
 * Request body for registering an action: its label and ID, input definitions, ordered steps, and
 * the error policy to apply.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	using System.Collections.Generic;

	public class RegisterActionBody
	{
		public string Label { get; set; }

		public string ID { get; set; }

		public IEnumerable<ActionInputDefinition> Inputs { get; set; }

		public IEnumerable<ActionStepDefinition> Steps { get; set; }

		public ActionErrorPolicy ErrorPolicy { get; set; }
	}
}
