namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents all structured information about a condition corresponding to a particular field in a word list condition.
	/// </summary>
	[DebuggerDisplay("{field}")]
	public class WordListFieldCondition
	{
		/// <summary>
		/// Gets or sets the object condition to apply to the given field.
		/// </summary>
		public WordListCondition condition { get; set; }

		/// <summary>
		/// Gets or sets the field to apply the condition to.
		/// </summary>
		public string field { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the condition on this individual field is advanced, meaning that the field popup needs to be opened to apply the state represented in the condition.
		/// </summary>
		public bool isAdvanced { get; set; }
	}
}
