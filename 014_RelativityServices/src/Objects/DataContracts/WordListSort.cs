namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a structured instance of a sort request in a word list control.
	/// </summary>
	[DebuggerDisplay("{column} {direction}")]
	public class WordListSort
	{
		/// <summary>
		/// Gets or sets the name of the column to sort on.
		/// </summary>
		public string column { get; set; }

		/// <summary>
		/// Gets or sets the direction for the column to sort in, namely either ascending or descending.
		/// </summary>
		public string direction { get; set; }
	}
}
