/*
 * Names the generic query result set closed over Client, adding no members.
 */
namespace Relativity.Services.Client
{
	public class ClientQueryResultSet : QueryResultSet<Client>
	{
	}
}
