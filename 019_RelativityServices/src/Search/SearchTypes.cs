/*
 * String tags stored in SavedSearchRef.SearchType. GetSearchType switches on these exact values,
 * so changing one breaks that mapping.
 */
namespace Relativity.Services.Search
{
    public class SearchTypes
    {
        public const string KEYWORD = "KeywordSearch";
        public const string ANALYTICS = "AnalyticsSearch";
        public const string DTSEARCH = "dtSearch";
        public const string DATAGRID = "DataGridSearch";
    }
}
