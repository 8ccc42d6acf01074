/*
 * Flags that choose whether pause and email options are shown for this outcome.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Actions
{
	public class ErrorPolicy
	{
		public bool ShowPause { get; set; }
		public bool ShowEmail { get; set; }
	}
}
