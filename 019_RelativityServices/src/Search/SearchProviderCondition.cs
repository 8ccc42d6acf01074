/*
 * Pairs a search index reference with an input string. Both start null because no constructor sets
 * them.
 */
namespace Relativity.Services.Search
{
    using System.Diagnostics.CodeAnalysis;
    using Relativity.Services.SearchIndex;

    public class SearchProviderCondition
    {
        public SearchIndexRef SearchIndex { get; set; }

        public string Input { get; set; }
    }
}
