namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// The values act as bit flags: Tokenized is 1, errors is 2, and TokenizedWithErrors is their
	/// sum, 3.
	/// </summary>
	public enum LongTextBehavior
    {
		/// <summary>
		/// If this flag is defined on the C# FieldValuePair, it is the same as specifying no flag.
		/// </summary>
		Default = 0,

		/// <summary>
		/// When passing in a Field Value Pair that has a FieldUpdateBehavior other than Replace, if you use the LongTextBehavior
		/// flags to specify either:
		///     ReturnTokenizedData
		/// or
		///     ReplaceWithTokenizedData
		/// then Relativity will return data in a tokenized format.
		/// If there is no data inside of the text (i.e. the text is all white space), then
		/// Relativity will throw a NoTokenizedDataFoundException.
		/// 
		/// This flag is only valid on data returned from Relativity / being queried.
		/// </summary>
		Tokenized = 1,

		/// <summary>
		/// Value 2 is the errors bit on its own, so it means Default plus ReturnErrors.
		/// </summary>
		DefaultWithErrors = 2,

		/// <summary>
		/// If this flag is defined on the C# FieldValuePair, it means the same as:
		///		ReturnTokenizedData and ReturnErrors
		/// </summary>
		TokenizedWithErrors = 3,
	}
}
