/*
 * One word-list entry: a keyword with its word and document counts, set once in the constructor.
 * The debugger display shows the keyword.
 */
namespace Relativity.Services.Search
{
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;

	[DebuggerDisplay("{Keyword}")]
	public class WordListResult
	{
		public readonly string Keyword;

		public readonly long TotalWords;

		public readonly long TotalDocuments;

		public WordListResult(string keyword, long totalWords, long totalDocuments)
		{
			Keyword = keyword;
			TotalWords = totalWords;
			TotalDocuments = totalDocuments;
		}
	}
}
