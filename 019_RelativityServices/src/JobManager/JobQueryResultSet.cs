/*
 * Query result set typed over JobSummary; it adds no members.
 */
namespace Relativity.Services.JobManager
{
	public class JobQueryResultSet : QueryResultSet<JobSummary>
	{
	}
}
