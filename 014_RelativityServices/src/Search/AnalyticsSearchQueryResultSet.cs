/*
 * Fixes QueryResultSet to AnalyticsSearch items, adding no members.
 */
namespace Relativity.Services.Search
{
	public class AnalyticsSearchQueryResultSet : Relativity.Services.QueryResultSet<AnalyticsSearch>
	{
	}
}
