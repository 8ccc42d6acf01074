/*
 * Fixes QueryResultSet to DataGridSearch items, adding no members.
 */
namespace Relativity.Services.Search
{
	public class DataGridSearchQueryResultSet : Relativity.Services.QueryResultSet<DataGridSearch>
	{
	}
}
