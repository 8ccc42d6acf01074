/*
 * Member-audience Kepler service with one parameterless call whose Task carries no result.
 */
namespace Relativity.Services.DBStatus
{
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;

	[WebService("DB Status Manager")]
	[ServiceAudience(Audience.Member)]
	public interface IDBStatusManager : System.IDisposable
	{
		Task CallInvariantDBAsync();
	}
}
