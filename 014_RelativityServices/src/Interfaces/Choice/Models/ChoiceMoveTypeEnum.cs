namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Specifies move types for mass moving operation.
	/// </summary>
	public enum ChoiceMoveTypeEnum
	{
		/// <summary>
		/// Explicit values 0 and 1 keep the stored numbers fixed if members are reordered.
		/// </summary>
		Beginning = 0,

		End = 1
	}

	/// <summary>
	/// Specifies sort types for mass sorting operation.
	/// </summary>
	public enum ChoiceReorderTypeEnum
	{
		/// <summary>
		/// Ascending is 0, the default of an unset value.
		/// </summary>
		Ascending = 0,

		Descending = 1
	}
}
