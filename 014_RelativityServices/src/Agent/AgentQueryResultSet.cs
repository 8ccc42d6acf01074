/*
 * Names a concrete QueryResultSet of Agent items and adds no members of its own.
 */
namespace Relativity.Services.Agent
{
	public class AgentQueryResultSet : QueryResultSet<Agent>
	{
		public AgentQueryResultSet() {
		}
	}
}
