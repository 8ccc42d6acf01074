namespace Relativity.Services.Interfaces.Choice
{
	/// <summary>
	/// Contains Service Constants.
	/// </summary>
	public static class ChoiceConstants
	{
		/// <summary>
		/// Choices service module name.
		/// </summary>
		public const string MODULE_PREFIX = "Relativity.Choices";

		/// <summary>
		/// Choices service route.
		/// </summary>
		public const string CHOICE_ROUTE = "choice";
	}

}
