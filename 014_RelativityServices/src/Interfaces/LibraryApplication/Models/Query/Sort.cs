namespace Relativity.Services.Interfaces.LibraryApplication.Models.Query
{
	/// <summary>
	/// Represents a sort condition.
	/// </summary>
	public class Sort
	{
		/// <summary>
		/// Gets or sets the name of the field by which to sort.
		/// </summary>
		public string FieldName { get; set; }

		/// <summary>
		/// Gets or sets the direction in which to sort (Asc or Desc).
		/// </summary>
		public SortDirection Direction { get; set; }
	}
}
