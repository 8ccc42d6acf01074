namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Name, type and position of one supporting field in a relational field's ordering.
	/// </summary>
	public class RelationalFieldOrder
	{
		/// <summary>
		/// Gets the name of the support fields.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets the type of the support field Name.
		/// </summary>
		public string Type { get; set; }

		/// <summary>
		/// Gets the order of the support field Name.
		/// </summary>
		public int Order { get; set; }
	}
}
