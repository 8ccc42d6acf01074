using System;
using System.Threading.Tasks;
using Relativity.Kepler.Services;

namespace Relativity.DataTransfer.Legacy.SDK.ImportExport.V1
{
	/// <summary>
	/// The legacy import/export service of a workspace's file storage, called through the service proxy.
	/// </summary>
	[ServiceModule("Legacy Data Transfer Module")]
	[WebService("File IO Service")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspaces/{workspaceID:int}/file-io")]
	public interface IFileIOService : IDisposable
	{
		/// <summary>
		/// Gets the path of the workspace's bulk-load (BCP) share.
		/// </summary>
		[HttpPost]
		[Route("bcp-share-path")]
		Task<string> GetBcpSharePathAsync(int workspaceID, string correlationID);
	}
}
