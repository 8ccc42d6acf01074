namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents a sort parameter to sort a result set.
	/// </summary>
	public class Sort
	{
		/// <summary>
		/// Gets or sets a value indicating the sort order (returns a numberic sort value - all sortRules sorted first).
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets a value indicating the actul sort rule for the text field.
		/// </summary>
		public SortEnum Direction { get; set; }

		/// <summary>
		/// Gets or sets a value indicating the field reference for the sort.
		/// </summary>
		public FieldRef FieldIdentifier { get; set; } = new FieldRef();
	}
}
