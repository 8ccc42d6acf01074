namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a structured condition corresponding to a particular field in a word list condition.
	/// </summary>
	[DebuggerDisplay("{@operator} {value}")]
	public class WordListCondition
	{
		/// <summary>
		/// Gets or sets the operator for this condition. For example, in the condition "= 'a', the operator is '='.
		/// </summary>
		[SuppressMessage(
			"Microsoft.Naming",
			"CA1720:IdentifiersShouldNotContainTypeNames",
			MessageId = "operator",
			Justification = "This must be called \"operator\" for serialization to work.")]
		public string @operator { get; set; }

		/// <summary>
		/// Gets or sets the value for this condition. For example, in the condition "= 'a'", the value is "a".
		/// </summary>
		public string value { get; set; }

		/// <summary>
		/// Gets or sets the text that will be displayed on the right-hand side of the condition. Sometimes this will be the same text as that in the value.
		/// </summary>
		public string displayValue { get; set; }
	}
}
