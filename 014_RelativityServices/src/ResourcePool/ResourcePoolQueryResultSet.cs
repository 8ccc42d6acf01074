/*
 * Names a QueryResultSet of ResourcePool items and adds no members of its own.
 */
namespace Relativity.Services.ResourcePool
{
	public class ResourcePoolQueryResultSet : QueryResultSet<ResourcePool>
	{
		public ResourcePoolQueryResultSet() {
		}
	}
}
