/*
 * Fixes QueryResultSet to dtSearch items, adding no members.
 */
namespace Relativity.Services.Search
{
	public class dtSearchQueryResultSet : Relativity.Services.QueryResultSet<dtSearch>
	{
	}
}
