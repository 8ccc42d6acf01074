namespace Relativity.AutomatedWorkflows.Services.Interfaces.DataContracts
{
	/// <summary>
	/// Represents UI element types
	/// </summary>
	public enum UIElementType
	{
		/// <summary>
		/// Value will be displayed in a dropdown
		/// </summary>
		Dropdown,

		/// <summary>
		/// Value will be pulled from URL properties using Label setting as the key
		/// <para>[BaseUrl]?myInputObject=[InputID]</para>
		/// </summary>
		Hidden,

		/// <summary>
		/// Values will be displayed as a series of checkboxes. Multiple can be selected
		/// </summary>
		MultiCheckbox
	}
}
