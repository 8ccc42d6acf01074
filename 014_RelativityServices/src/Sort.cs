namespace Relativity.Services
{
	using SortEnum = Relativity.Services.Objects.DataContracts.SortEnum;

	/// <summary>
	/// One sort of a Query: the field, its direction and its place among the sorts.
	/// </summary>
	public class Sort
	{
		public SortEnum Direction { get; set; }

		public Field.FieldRef FieldIdentifier { get; set; } = new Field.FieldRef();

		public int Order { get; set; }
	}
}
