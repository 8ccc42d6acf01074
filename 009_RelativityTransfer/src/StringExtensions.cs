namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the string extensions.
	/// </summary>
	public static class StringExtensions
	{
		#region Constants

		/// <summary>
		/// Defines the blockize.
		/// </summary>
		private const int BlockSize = 16;

		#endregion Constants

		#region Static Methods

		/// <summary>
		/// Truncates the string based on length.
		/// </summary>
		/// <param name="phrase">The phrase.</param>
		/// <param name="length">The length.</param>
		/// <returns>The truncated string.</returns>
		public static string Truncate(this string phrase, int length)
		{
			// Text is returned unchanged when it is null or empty, when it already fits, or when
			// length is below 3 and leaves no room for the ellipsis.
			if (string.IsNullOrEmpty(phrase) || (phrase.Length <= length) || ((length - 3) < 0))
			{
				return phrase; 
			}

			// The ellipsis counts toward the limit. For example, "abcdefghij" with length 6 gives
			// "abc...", which is 6 characters.
			return phrase.Substring(0, length - 3) + "...";
		}

		#endregion Static Methods
	}
}
