namespace Relativity.Services.FieldMapping
{
	/// <summary>
	/// Represents a sorting direction.
	/// </summary>
	public enum SortingDirection
	{
		/// <summary>
		/// Sort from beginning to end.
		/// </summary>
		Asc,

		/// <summary>
		/// Sort from end to beginning.
		/// </summary>
		Desc,
	}

	/// <summary>
	/// Represents a field name.
	/// </summary>
	public enum FieldName
	{
		/// <summary>
		/// Represents the field name.
		/// </summary>
		Name,

		/// <summary>
		/// Represents the field data type.
		/// </summary>
		DataType,

		/// <summary>
		/// Represents the description of the field.
		/// </summary>
		Description,

		/// <summary>
		/// Represents the field name in Relativity.
		/// </summary>
		RelativityFieldName
	}
}
