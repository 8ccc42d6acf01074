/*
 * Shared constants: route and display names used by the service contract's attributes, plus the
 * set of trigger states treated as known.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces {
	using System.Collections.Generic;

	using Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts.Triggers;

	public class Constants
	{
		public const string AUTOMATED_WORKFLOWS_SERVICE_ROUTE = "Service";
		public const string AUTOMATED_WORKFLOWS_MODULE_ROUTE = "Relativity.AutomatedWorkflows";
		public const string AUTOMATED_WORKFLOWS_SERVICE_NAME = "Automated Workflows Service";
        public const string AUTOMATED_WORKFLOWS_MODULE_NAME = "Automated Workflows Module";

        /// <summary>
        /// ValidationErrorMessages joins this set into its message text when its type initializes,
        /// so adding a state here changes the listed allowed values.
        /// </summary>
        public static readonly HashSet<string> KNOWN_TRIGGER_STATES = new HashSet<string>
		{
			TriggerState.Complete,
			TriggerState.CompleteWithErrors,
			TriggerState.Error
		};
	}
}
