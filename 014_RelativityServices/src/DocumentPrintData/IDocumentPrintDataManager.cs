/*
 * Member-audience service with one call that takes print options as a string and a workspace ID,
 * and returns a string.
 */
namespace Relativity.Services.DocumentPrintData
{
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;

	[WebService("DocumentPrintDataManager")]
	[ServiceAudience((Audience.Member))]
	public interface IDocumentPrintDataManager : System.IDisposable
	{
		Task<string> GetDocumentPrintDataAsync(string printOptions, int workspaceId);
	}
}
