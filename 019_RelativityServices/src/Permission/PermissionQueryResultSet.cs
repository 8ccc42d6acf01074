/*
 * Query result set typed over Permission; it adds no members.
 */
namespace Relativity.Services.Permission
{
	public class PermissionQueryResultSet : QueryResultSet<Permission>
	{
	}
}
