/*
 * Fixes QueryResultSet to SearchContainer items, adding no members.
 */
namespace Relativity.Services.Search
{
	public class SearchContainerQueryResultSet : Relativity.Services.QueryResultSet<SearchContainer>
	{
	}
}
