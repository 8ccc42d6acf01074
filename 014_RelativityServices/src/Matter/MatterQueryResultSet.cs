/*
 * Names a QueryResultSet of Matter items and adds no members of its own.
 */
namespace Relativity.Services.Matter
{
	public class MatterQueryResultSet : QueryResultSet<Matter>
	{
		public MatterQueryResultSet() {
		}
	}
}
