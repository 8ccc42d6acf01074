using System;
using System.Threading.Tasks;
using Relativity.DataTransfer.Legacy.SDK.ImportExport.V1.Models;
using Relativity.Kepler.Services;

namespace Relativity.DataTransfer.Legacy.SDK.ImportExport.V1
{
	/// <summary>
	/// The legacy import/export service of a workspace's file storage, called through the service proxy.
	/// </summary>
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

		/// <summary>
		/// Gets name/value rows of the space of the workspace's default file repository.
		/// </summary>
		[HttpPost]
		[Route("default-repository-space-report")]
		Task<string[][]> GetDefaultRepositorySpaceReportAsync(int workspaceID, string correlationID);

		/// <summary>
		/// Writes the first chunk of a file into a directory of the repository; the answer names the file written.
		/// </summary>
		[HttpPost]
		[Route("begin-fill")]
		Task<IoResponse> BeginFillAsync(int workspaceID, byte[] b, string documentDirectory, string fileName, string correlationID);

		/// <summary>
		/// Appends the next chunk to a file begun by <see cref="BeginFillAsync"/>.
		/// </summary>
		[HttpPost]
		[Route("file-fill")]
		Task<IoResponse> FileFillAsync(int workspaceID, string documentDirectory, string fileName, byte[] b, string correlationID);

		/// <summary>
		/// Removes a file begun by <see cref="BeginFillAsync"/>.
		/// </summary>
		[HttpPost]
		[Route("remove-fill")]
		Task RemoveFillAsync(int workspaceID, string documentDirectory, string fileName, string correlationID);

		/// <summary>
		/// Removes a temporary file from the workspace's default file repository.
		/// </summary>
		[HttpPost]
		[Route("remove-temp-file")]
		Task RemoveTempFileAsync(int workspaceID, string fileName, string correlationID);
	}
}
