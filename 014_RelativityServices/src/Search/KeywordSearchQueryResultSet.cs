/*
 * Fixes QueryResultSet to KeywordSearch items, adding no members.
 */
namespace Relativity.Services.Search
{
	public class KeywordSearchQueryResultSet : Relativity.Services.QueryResultSet<KeywordSearch>
	{
	}
}
