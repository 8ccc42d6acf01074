namespace Relativity.Services.Interfaces.LibraryApplication
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Kepler.Transport;
	using Relativity.Services.Interfaces.LibraryApplication.Models;

	/// <summary>
	/// Provides services that work with Library Applications in Relativity.
	/// </summary>
	[WebService("Library Application Manager")]
	[RoutePrefix("workspace/{workspaceID:int}/libraryapplications")]
    [ServiceAudience(Audience.Public)]
    public interface ILibraryApplicationManager : IDisposable
    {
		/// <summary>
		/// Stores a new library application package and installs it to the provided workspace. 
		/// Also optionally performs an OOTB package post-install action.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="rapStream">The .rap package file stream.</param>
		/// <returns>
		/// Returns the <see cref="CreateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPost]
        [Route("")]
        Task<CreateLibraryApplicationResponse> CreateAsync(int workspaceID, IKeplerStream rapStream);

		/// <summary>
		/// Stores a new library application package and installs it to the provided workspace. 
		/// Also optionally performs an OOTB package post-install action.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="rapStream">The .rap package file stream.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="CreateLibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="CreateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPost]
        [Route("{includeActions:bool}")]
        Task<CreateLibraryApplicationResponse> CreateAsync(int workspaceID, IKeplerStream rapStream, bool includeActions);

		/// <summary>
		/// Installs an existing library application to the provided workspace. 
		/// Also optionally performs an OOTB package post-install action.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="packageGuid">The package <see cref="LibraryApplication.PackageGuid"/>.</param>
		/// <returns>
		/// Returns the <see cref="CreateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPost]
        [Route("{packageGuid:guid}")]
        Task<CreateLibraryApplicationResponse> CreateAsync(int workspaceID, Guid packageGuid);

		/// <summary>
		/// Installs an existing library application to the provided workspace. 
		/// Also optionally performs an OOTB package post-install action.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="packageGuid">The package <see cref="LibraryApplication.PackageGuid"/>.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="CreateLibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="CreateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPost]
        [Route("{packageGuid:guid}/{includeActions:bool}")]
        Task<CreateLibraryApplicationResponse> CreateAsync(int workspaceID, Guid packageGuid, bool includeActions);

		/// <summary>
		/// Updates an installed library application with a new revision stream and performs an upgrade.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="rapStream">The .rap package file stream.</param>
		/// <param name="request">The update request object.</param>
		/// <returns>
		/// Returns the <see cref="UpdateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPut]
        [Route("")]
        Task<UpdateLibraryApplicationResponse> UpdateAsync(int workspaceID, IKeplerStream rapStream, UpdateLibraryApplicationRequest request);

		/// <summary>
		/// Updates an installed library application with a new revision stream and performs an upgrade.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="rapStream">The .rap package file stream.</param>
		/// <param name="request">The update request object.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="UpdateLibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="UpdateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPut]
        [Route("{includeActions:bool}")]
        Task<UpdateLibraryApplicationResponse> UpdateAsync(int workspaceID, IKeplerStream rapStream, UpdateLibraryApplicationRequest request, bool includeActions);

		/// <summary>
		/// Updates an installed library application with a new package revision and performs an upgrade.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="packageGuid">The package <see cref="LibraryApplication.PackageGuid"/>.</param>
		/// <param name="request">The update request object.</param>
		/// <returns>
		/// Returns the <see cref="UpdateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPut]
        [Route("{packageGuid:guid}")]
        Task<UpdateLibraryApplicationResponse> UpdateAsync(int workspaceID, Guid packageGuid, UpdateLibraryApplicationRequest request);

		/// <summary>
		/// Updates an installed library application with a new package revision and performs an upgrade.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="packageGuid">The package <see cref="LibraryApplication.PackageGuid"/>.</param>
		/// <param name="request">The update request object.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="UpdateLibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="UpdateLibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpPut]
        [Route("{packageGuid:guid}/{includeActions:bool}")]
        Task<UpdateLibraryApplicationResponse> UpdateAsync(int workspaceID, Guid packageGuid, UpdateLibraryApplicationRequest request, bool includeActions);

		/// <summary>
		/// Reads an installed library application.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <returns>
		/// Returns the <see cref="LibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationID:int}")]
        Task<LibraryApplicationResponse> ReadAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Reads an installed library application.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <param name="includeMetadata">Will hydrate the the metadata properties on the <see cref="LibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="LibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="LibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationID:int}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<LibraryApplicationResponse> ReadAsync(int workspaceID, int applicationID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Reads an installed library application.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGUID">The library application GUID.</param>
		/// <returns>
		/// Returns the <see cref="LibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationGUID:guid}")]
        Task<LibraryApplicationResponse> ReadAsync(int workspaceID, Guid applicationGUID);

		/// <summary>
		/// Reads an installed library application.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGUID">The library application GUID.</param>
		/// <param name="includeMetadata">Will hydrate the the metadata properties on the <see cref="LibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="LibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="LibraryApplicationResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationGUID:guid}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<LibraryApplicationResponse> ReadAsync(int workspaceID, Guid applicationGUID, bool includeMetadata, bool includeActions);
		
		/// <summary>
		/// Reads all installed library applications.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <returns>
		/// Returns a list of <see cref="LibraryApplicationResponse"/> response objects.
		/// </returns>
		[HttpGet]
        [Route("")]
        Task<List<LibraryApplicationResponse>> ReadAllAsync(int workspaceID);

		/// <summary>
		/// Reads all installed library applications.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="includeMetadata">Will hydrate the the metadata properties on the <see cref="LibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <param name="includeActions">Will hydrate the <see cref="Models.LibraryApplication.Actions"/> property on the <see cref="LibraryApplicationResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns a list of <see cref="LibraryApplicationResponse"/> response objects.
		/// </returns>
		[HttpGet]
        [Route("{includeMetadata:bool}/{includeActions:bool}")]
        Task<List<LibraryApplicationResponse>> ReadAllAsync(int workspaceID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Reads the bytes of the application package.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <returns>
		/// Returns the <see cref="IKeplerStream"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationID:int}/contents")]
        Task<IKeplerStream> ReadApplicationContentsAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Reads the bytes of the application package.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGUID">The library application GUID.</param>
		/// <returns>
		/// Returns the <see cref="IKeplerStream"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationGUID:guid}/contents")]
        Task<IKeplerStream> ReadApplicationContentsAsync(int workspaceID, Guid applicationGUID);

		/// <summary>
		/// Deletes an installed library application.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		[HttpDelete]
        [Route("{applicationID:int}")]
        Task DeleteAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Deletes an installed library application.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGuid">The library application GUID.</param>
		[HttpDelete]
        [Route("{applicationGuid:guid}")]
        Task DeleteAsync(int workspaceID, Guid applicationGuid);

		/// <summary>
		/// Retries the latest library install job.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <returns>
		/// Returns the <see cref="RetryLibraryInstallResponse"/> response object.
		/// </returns>
		[HttpPut]
        [Route("{applicationID:int}/libraryinstall")]
        Task<RetryLibraryInstallResponse> RetryLibraryInstallAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Retries the latest library install job.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGUID">The library application GUID.</param>
		/// <returns>
		/// Returns the <see cref="RetryLibraryInstallResponse"/> response object.
		/// </returns>
		[HttpPut]
        [Route("{applicationGUID:guid}/libraryinstall")]
        Task<RetryLibraryInstallResponse> RetryLibraryInstallAsync(int workspaceID, Guid applicationGUID);

		/// <summary>
		/// Gets the latest library application install job status. This does not include individual actions.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <returns>
		/// Returns the <see cref="GetInstallStatusResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationID:int}/libraryinstall")]
        Task<GetInstallStatusResponse> GetLibraryInstallStatusAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Gets the latest library application install job status. This does not include individual actions.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGuid">The library application GUID.</param>
		/// <returns>
		/// Returns the <see cref="GetInstallStatusResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationGuid:guid}/libraryinstall")]
        Task<GetInstallStatusResponse> GetLibraryInstallStatusAsync(int workspaceID, Guid applicationGuid);

		/// <summary>
		/// Gets the latest library application install job status and optionally includes individual actions.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <param name="includeActions">Will hydrate the <see cref="InstallJobStatus.Actions"/> property on the <see cref="GetInstallStatusResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="GetInstallStatusResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationID:int}/libraryinstall/{includeActions:bool}")]
        Task<GetInstallStatusResponse> GetLibraryInstallStatusAsync(int workspaceID, int applicationID, bool includeActions);

		/// <summary>
		/// Gets the latest library application install job status and optionally includes individual actions.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGuid">The library application GUID.</param>
		/// <param name="includeActions">Will hydrate the <see cref="InstallJobStatus.Actions"/> property on the <see cref="GetInstallStatusResponse"/> response object if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="GetInstallStatusResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationGuid:guid}/libraryinstall/{includeActions:bool}")]
        Task<GetInstallStatusResponse> GetLibraryInstallStatusAsync(int workspaceID, Guid applicationGuid, bool includeActions);

		/// <summary>
		/// Cancels the latest library application install job.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <returns>
		/// Returns the <see cref="CancelLibraryInstallResponse"/> response object.
		/// </returns>
		[HttpDelete]
        [Route("{applicationID:int}/libraryinstall")]
        Task<CancelLibraryInstallResponse> CancelLibraryInstallAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Cancels the latest library application install job.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGuid">The library application GUID.</param>
		/// <returns>
		/// Returns the <see cref="CancelLibraryInstallResponse"/> response object.
		/// </returns>
		[HttpDelete]
        [Route("{applicationGuid:guid}/libraryinstall")]
        Task<CancelLibraryInstallResponse> CancelLibraryInstallAsync(int workspaceID, Guid applicationGuid);

		/// <summary>
		/// Stores a new library application package.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="rapStream">The .rap package file stream.</param>
		/// <returns>
		/// Returns the <see cref="PackageDetailsResponse"/> response object.
		/// </returns>
		[HttpPost]
        [Route("package")]
        Task<PackageDetailsResponse> UploadPackageAsync(int workspaceID, IKeplerStream rapStream);

		/// <summary>
		/// Deletes an existing library application package.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="packageGuid">The package <see cref="LibraryApplication.PackageGuid"/>.</param>
		[HttpDelete]
        [Route("package/{packageGuid:guid}")]
        Task DeletePackageAsync(int workspaceID, Guid packageGuid);

		/// <summary>
		/// Reads the bytes of the application package.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="packageGuid">The package <see cref="LibraryApplication.PackageGuid"/>.</param>
		/// <returns>
		/// Returns the <see cref="IKeplerStream"/> response object.
		/// </returns>
		[HttpGet]
        [Route("package/{packageGuid:guid}/contents")]
        Task<IKeplerStream> DownloadPackageAsync(int workspaceID, Guid packageGuid);

		/// <summary>
		/// Returns information about a library application hosting instance status.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationGUID">The library application GUID.</param>
		/// <returns>
		/// Returns the <see cref="ApplicationHostingStatusResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationGUID:guid}/hostingStatus")]
        Task<ApplicationHostingStatusResponse> GetApplicationHostingStatusAsync(int workspaceID, Guid applicationGUID);

		/// <summary>
		/// Returns information about a library application hosting instance status.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="applicationID">The library application ID.</param>
		/// <returns>
		/// Returns the <see cref="ApplicationHostingStatusResponse"/> response object.
		/// </returns>
		[HttpGet]
        [Route("{applicationID:int}/hostingStatus")]
        Task<ApplicationHostingStatusResponse> GetApplicationHostingStatusAsync(int workspaceID, int applicationID);
    }
}
