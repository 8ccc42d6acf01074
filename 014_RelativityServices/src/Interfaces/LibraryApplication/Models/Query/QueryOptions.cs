using System.Collections.Generic;

namespace Relativity.Services.Interfaces.LibraryApplication.Models.Query
{
	/// <summary>
	/// Query Options used to modify the LibraryApplication Query Request.
	/// </summary>
	public class QueryOptions
	{
		/// <summary>
		/// Gets or sets the WHERE clause to run on the order.
		/// </summary>
		public string Condition { get; set; }

		/// <summary>
		/// Gets or sets the sorting rules to apply.
		/// </summary>
		public List<Sort> Sorts { get; set; } = new List<Sort>();
	}
}
