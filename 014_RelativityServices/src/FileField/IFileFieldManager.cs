namespace Relativity.Services.FileField
{
	using System;
	using System.Threading;
	using System.Threading.Tasks;
	using Relativity.Kepler.Services;
	using Relativity.Kepler.Transport;
	using Relativity.Services.DataContracts.DTOs;
	using Relativity.Services.FileField.Models;
	using Relativity.Services.Files;
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Describes the interface of the File Field Manager service,
	/// which allows for downloading and uploading files to and from file fields.
	/// </summary>
	[WebService("File Field Manager")]
	[RoutePrefix(FileFieldConstants.BASE_SERVICE_ROUTE)]
	[ServiceAudience(Relativity.Kepler.Services.Audience.Public)]
	public interface IFileFieldManager : IDisposable
	{
		/// <summary>
		/// Gets all files for dynamic objects from a file field.
		/// </summary>
		/// <remarks>
		/// This method is deprecated. Use <see cref="DownloadAsync"/> instead.
		/// </remarks>
		/// <param name="workspaceID">The workspace to get all dynamic objects from.</param>
		/// <param name="fileFieldArtifactID">The file field to get all files from.</param>
		/// <param name="objectIDs">The dynamic objects to get all files from.</param>
		/// <returns> An array of <see cref="DynamicFileResponse"/>. </returns>
		[HttpPost]
		[Route("getfilesfordynamicobjects")]
		[Obsolete]
		Task<DynamicFileResponse[]> GetFilesForDynamicObjectsAsync(
			int workspaceID,
			int fileFieldArtifactID,
			int[] objectIDs);

		/// <summary>
		/// Downloads a file from a file field.
		/// </summary>
		/// <param name="workspaceID">The workspace containing the field to download from.</param>
		/// <param name="objectRef">The object containing the field to download from.</param>
		/// <param name="field">The field to download from.</param>
		/// <returns> The downloaded file stream.</returns>
		[HttpPost]
		[Route("download")]
		Task<IKeplerStream> DownloadAsync(
			int workspaceID,
			RelativityObjectRef objectRef,
			FieldRef field);

		/// <summary>
		/// Uploads a file to a file field.
		/// </summary>
		/// <param name="workspaceID">The workspace containing the field to upload to.</param>
		/// <param name="field">The field to upload to.</param>
		/// <param name="objectRef">The object containing the file field to upload a file to.</param>
		/// <param name="fileName">The name of the file to upload.</param>
		/// <param name="file">The file to be uploaded.</param>
		/// <returns>A <see cref="FileRef"/>.</returns>
		[HttpPost]
		[Route("upload")]
		Task<FileRef> UploadAsync(
			int workspaceID,
			FieldRef field,
			RelativityObjectRef objectRef,
			string fileName,
			IKeplerStream file);

		/// <summary>
		/// Uploads a file to a file field.
		/// </summary>
		/// <param name="workspaceID">The workspace containing the field to upload to.</param>
		/// <param name="field">The field to upload to.</param>
		/// <param name="objectRef">The object containing the file field to upload a file to.</param>
		/// <param name="fileName">The name of the file to upload.</param>
		/// <param name="file">The file to be uploaded.</param>
		/// <param name="progress">An optional progress reporter.</param>
		/// <returns>A <see cref="FileRef"/>.</returns>
		[HttpPost]
		[Route("upload")]
		Task<FileRef> UploadAsync(
			int workspaceID,
			FieldRef field,
			RelativityObjectRef objectRef,
			string fileName,
			IKeplerStream file,
			IProgress<ProgressReport> progress);

		/// <summary>
		/// Uploads a file to a file field.
		/// </summary>
		/// <param name="workspaceID">The workspace containing the field to upload to.</param>
		/// <param name="field">The field to upload to.</param>
		/// <param name="objectRef">The object containing the file field to upload a file to.</param>
		/// <param name="fileName">The name of the file to upload.</param>
		/// <param name="file">The file to be uploaded.</param>
		/// <param name="cancel">The cancellation token.</param>
		/// <param name="progress">An optional progress reporter.</param>
		/// <returns>A <see cref="FileRef"/>.</returns>
		[HttpPost]
		[Route("upload")]
		Task<FileRef> UploadAsync(
			int workspaceID,
			FieldRef field,
			RelativityObjectRef objectRef,
			string fileName,
			IKeplerStream file,
			CancellationToken cancel,
			IProgress<ProgressReport> progress);
	}
}
