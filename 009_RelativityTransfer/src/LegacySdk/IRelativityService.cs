using System;
using System.Data;
using System.Threading.Tasks;
using Relativity.Kepler.Services;

namespace Relativity.DataTransfer.Legacy.SDK.ImportExport.V1
{
	/// <summary>
	/// The legacy import/export service of the instance's configuration, called through the service proxy.
	/// </summary>
	[ServiceModule("Legacy Data Transfer Module")]
	[WebService("Relativity Service")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("relativity")]
	public interface IRelativityService : IDisposable
	{
		/// <summary>
		/// Reads the instance settings the import/export clients use, as a table of Section, Name and Value.
		/// </summary>
		[HttpPost]
		[Route("rdc-configuration")]
		Task<ResultSet<DataSet>> RetrieveRdcConfigurationAsync(string correlationID);
	}
}
