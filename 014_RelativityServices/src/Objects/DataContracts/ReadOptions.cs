namespace Relativity.Services.Objects.DataContracts
{
	using System.Collections.Generic;

	/// <summary>
	/// Presents options that are applied when completing a retrieval operation.
	/// </summary>
	public class ReadOptions : OperationOptions
	{
		/// <summary>
		/// Gets or sets represents the max characters should be returned for Long Text or Fixed Length Text values.
		/// </summary>
		public int? MaxCharactersForLongTextValues { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the behaviour for the long text values returned in the result.
		/// </summary>
		public LongTextBehavior LongTextBehavior { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether fields types that should be returned as string.
		/// </summary>
		public IEnumerable<FieldType> FieldTypesToReturnAsString { get; set; }
	}
}
