/*
 * Holds the message texts returned when trigger registration fails validation, covering unique
 * trigger IDs, duplicate or unknown states, duplicate input IDs and source values, child source
 * labels, and nesting depth of child inputs.
 */
namespace Relativity.AutomatedWorkflows.Services.Interfaces.ErrorMessages
{
	using System.Linq;

	public static class ValidationErrorMessages
	{
		/// <summary>
		/// Static initializers run in declaration order, so this must stay above the message that
		/// interpolates it; with the three known states it yields the values "complete",
		/// "complete-with-errors" and "error", joined with commas in the set's enumeration order.
		/// </summary>
		private static readonly string _knownStatesString = string.Join(", ", Constants.KNOWN_TRIGGER_STATES);

		public static readonly string TRIGGER_ID_ALREADY_EXISTS = "Trigger 'ID' should be unique";

		public static readonly string TRIGGER_STATES_MUST_CONTAIN_NO_DUPLICATE_STATES = "'States' property should have no duplicate states";

		public static readonly string TRIGGER_STATES_CONTAIN_UNKNOWN_VALUES = $"Only available values for 'States' are [{_knownStatesString}]";
		
		public static readonly string TRIGGER_INPUTS_SHOULD_NOT_CONTAIN_DUPLICATE_IDS = "'Inputs' should not contain items with duplicate IDs";
		
		public static readonly string TRIGGER_INPUT_SOURCES_SHOULD_NOT_CONTAIN_DUPLICATE_VALUES = "'TriggerInputSources' should not contain items with duplicate 'Value' properties";

		public static readonly string TRIGGER_INPUT_CHILDREN_SHOULD_NOT_CONTAIN_DUPLICATE_IDS = "'Children' inputs should not contain items with duplicate IDs";
		
		public static readonly string TRIGGER_INPUT_CHILDREN_LABEL_INPUT_SOURCE_SHOULD_NOT_BE_EMPTY = "'Label' for Child input source should be empty - parent input source label will be used instead";
		
		public static readonly string TRIGGER_INPUT_CHILDREN_CANNOT_BE_NESTED_MORE_THAN_ONCE = "'Children' cannot be nested more than once";
	}
}
