/*
 * String values a trigger can report, used as the known-state set and the registration defaults.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers
{
	public class TriggerState
	{
		public const string Complete = "complete";

		public const string CompleteWithErrors = "complete-with-errors";

		public const string Error = "error";
	}
}
