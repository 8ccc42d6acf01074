/*
 * Wraps word-list entries and a total count in readonly fields. The list is kept as passed, not
 * copied, and TotalResults is not derived from its length.
 */
namespace Relativity.Services.Search
{
	using System.Collections.Generic;

	public class WordListDictionaryResponse
	{
		public readonly List<WordListResult> WordListResults;
		public readonly long TotalResults;

		public WordListDictionaryResponse(List<WordListResult> wordListResults, long totalResults)
		{
            WordListResults = wordListResults;
			TotalResults = totalResults;
		}
	}
}
