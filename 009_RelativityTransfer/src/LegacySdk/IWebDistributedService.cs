using System;
using System.Threading.Tasks;
using Relativity.Kepler.Services;
using Relativity.Kepler.Transport;

namespace Relativity.DataTransfer.Legacy.SDK.ImportExport.V1
{
	/// <summary>
	/// The legacy import/export service that downloads a workspace's files, called through the service proxy.
	/// </summary>
	[WebService("Web Distributed Service")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspaces/{workspaceID:int}/web-distributed")]
	public interface IWebDistributedService : IDisposable
	{
		/// <summary>
		/// Downloads the file a file field of an object holds.
		/// </summary>
		[HttpPost]
		[Route("field-file")]
		Task<IKeplerStream> DownloadFieldFileAsync(int workspaceID, int objectArtifactID, int fileID, int fileFieldArtifactID, string correlationID);

		/// <summary>
		/// Downloads a temporary file of the workspace's default file repository by its GUID.
		/// </summary>
		[HttpPost]
		[Route("temp-file")]
		Task<IKeplerStream> DownloadTempFileAsync(int workspaceID, Guid fileGuid, string correlationID);

		/// <summary>
		/// Downloads a document's native file by its GUID.
		/// </summary>
		[HttpPost]
		[Route("native-file")]
		Task<IKeplerStream> DownloadNativeFileAsync(int workspaceID, int artifactID, Guid fileGuid, string correlationID);
	}
}
