using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Relativity.Kepler.Services;
using Relativity.Kepler.Transport;
using Relativity.Services.Interfaces.LibraryApplication.Models;
using Relativity.Services.Interfaces.LibraryApplication.Models.Query;

namespace Relativity.Services.Interfaces.LibraryApplication
{
	/// <summary>
	/// Serves as the 'controller' for managing all methods and properties related to the APPLICATION INSTALL MANAGER.
	/// </summary>
	[WebService("Application Install Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/libraryapplications")]
	public interface IApplicationInstallManager : IDisposable
	{
		#region " Install "

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the same Workspace.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace where the application will be installed.</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="request">Models the options for installing Library Application</param>
		/// <returns>Task composed of response model</returns>
		[HttpPost]
		[Route("{applicationID:int}/install")]
		Task<InstallApplicationResponse> InstallApplicationAsync(int workspaceID, int applicationID, InstallApplicationRequest request);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the same Workspace.
		/// </summary>
		/// <param name="workspaceID">The Artifact ID of the Workspace where the application will be installed.</param>
		/// <param name="applicationGUID">The GUID of the Library Application to be installed</param>
		/// <param name="request">Models the options for installing Library Application</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationGUID:guid}/install")]
		Task<InstallApplicationResponse> InstallApplicationAsync(int workspaceID, Guid applicationGUID, InstallApplicationRequest request);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the same Workspace.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace where the application will be installed.</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="request">Models the options for installing Library Application</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationID:int}/install/{includeActions:bool}")]
		Task<InstallApplicationResponse> InstallApplicationAsync(int workspaceID, int applicationID, InstallApplicationRequest request, bool includeActions);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the same Workspace.
		/// </summary>
		/// <param name="workspaceID">The Artifact ID of the Workspace where the application will be installed.</param>
		/// <param name="applicationGUID">The GUID of the Library Application to be installed</param>
		/// <param name="request">Models the options for installing Library Application</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationGUID:guid}/install/{includeActions:bool}")]
		Task<InstallApplicationResponse> InstallApplicationAsync(int workspaceID, Guid applicationGUID, InstallApplicationRequest request, bool includeActions);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the all instances of the Workspace of the requested Application.
		/// </summary>
		/// <param name="workspaceID">The artifact ID of a Workspace associated to the Application you want to install. It is indifferent which Workspace is chosen as long as it is associated to the desired Application.</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="request">Models the options for installing Application</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationID:int}/install/all")]
		Task<InstallApplicationResponse> InstallApplicationAllAsync(int workspaceID, int applicationID, InstallApplicationAllRequest request);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the all instances of the Workspace of the requested Application.
		/// </summary>
		/// <param name="workspaceID">The artifact ID of a Workspace associated to the Application you want to install. It is indifferent which Workspace is chosen as long as it is associated to the desired Application.</param>
		/// <param name="applicationGUID">The GUID of the Library Application that is being installed.</param>
		/// <param name="request">Models the options for installing Application</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationGUID:guid}/install/all")]
		Task<InstallApplicationResponse> InstallApplicationAllAsync(int workspaceID, Guid applicationGUID, InstallApplicationAllRequest request);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the all instances of the Workspace of the requested Application.
		/// </summary>
		/// <param name="workspaceID">The artifact ID of a Workspace associated to the Application you want to install. It is indifferent which Workspace is chosen as long as it is associated to the desired Application.</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="request">Models the options for installing Application</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationID:int}/install/all/{includeActions:bool}")]
		Task<InstallApplicationResponse> InstallApplicationAllAsync(int workspaceID, int applicationID, InstallApplicationAllRequest request, bool includeActions);

		/// <summary>
		/// Asynchronously creates an instance of the requested Application in the all instances of the Workspace of the requested Application.
		/// </summary>
		/// <param name="workspaceID">The artifact ID of a Workspace associated to the Application you want to install. It is indifferent which Workspace is chosen as long as it is associated to the desired Application.</param>
		/// <param name="applicationGUID">The GUID of the Library Application that is being installed.</param>
		/// <param name="request">Models the options for installing Application</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationGUID:guid}/install/all/{includeActions:bool}")]
		Task<InstallApplicationResponse> InstallApplicationAllAsync(int workspaceID, Guid applicationGUID, InstallApplicationAllRequest request, bool includeActions);

		/// <summary>
		/// Asynchronously returns the status of the requested application install.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install/{applicationInstallID:int}")]
		Task<GetInstallStatusResponse> GetStatusAsync(int workspaceID, int applicationID, int applicationInstallID);

		/// <summary>
		/// Asynchronously returns the status of the requested application install.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/{applicationInstallID:int}")]
		Task<GetInstallStatusResponse> GetStatusAsync(int workspaceID, Guid applicationGuid, int applicationInstallID);

		/// <summary>
		/// Asynchronously returns the status of the requested application install.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install/{applicationInstallID:int}/{includeActions:bool}")]
		Task<GetInstallStatusResponse> GetStatusAsync(int workspaceID, int applicationID, int applicationInstallID, bool includeActions);

		/// <summary>
		/// Asynchronously returns the status of the requested application install.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/{applicationInstallID:int}/{includeActions:bool}")]
		Task<GetInstallStatusResponse> GetStatusAsync(int workspaceID, Guid applicationGuid, int applicationInstallID, bool includeActions);

		/// <summary>
		/// Asynchronously returns the install status of the requested application in the Workspace.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install?{includeActions:bool}")]
		Task<GetInstallStatusResponse> GetStatusAsync(int workspaceID, int applicationID, bool includeActions = false);

		/// <summary>
		/// Asynchronously returns the install status of the requested application in the Workspace.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install?{includeActions:bool}")]
		Task<GetInstallStatusResponse> GetStatusAsync(int workspaceID, Guid applicationGuid, bool includeActions = false);

		/// <summary>
		/// Asynchronously returns application install details.
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The Artifact ID of the Library Application</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		[HttpGet]
		[Route("{applicationID:int}/install/{applicationInstallID:int}/details/{start:int}/{length:int}")]
		Task<GetApplicationInstallDetailsResponse> GetApplicationInstallDetailsAsync(int workspaceID, int applicationID, int applicationInstallID, int start, int length);

		/// <summary>
		/// Asynchronously returns application install details.
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/{applicationInstallID:int}/details/{start:int}/{length:int}")]
		Task<GetApplicationInstallDetailsResponse> GetApplicationInstallDetailsAsync(int workspaceID, Guid applicationGuid, int applicationInstallID, int start, int length);

		/// <summary>
		/// Asynchronously returns application install details.
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The Artifact ID of the Library Application</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		[HttpGet]
		[Route("{applicationID:int}/install/{applicationInstallID:int}/details/{start:int}/{length:int}/{includeActions:bool}")]
		Task<GetApplicationInstallDetailsResponse> GetApplicationInstallDetailsAsync(int workspaceID, int applicationID, int applicationInstallID, int start, int length, bool includeActions);

		/// <summary>
		/// Asynchronously returns application install details.
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/{applicationInstallID:int}/details/{start:int}/{length:int}/{includeActions:bool}")]
		Task<GetApplicationInstallDetailsResponse> GetApplicationInstallDetailsAsync(int workspaceID, Guid applicationGuid, int applicationInstallID, int start, int length, bool includeActions);

		/// <summary>
		/// Asynchronously returns the application install details report.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The Artifact ID of the Library Application</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install/{applicationInstallID:int}/details/report")]
		Task<IKeplerStream> GetApplicationInstallDetailsReportAsync(int workspaceID, int applicationID, int applicationInstallID);

		/// <summary>
		/// Asynchronously returns the application install details report.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to return status results</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/{applicationInstallID:int}/details/report")]
		Task<IKeplerStream> GetApplicationInstallDetailsReportAsync(int workspaceID, Guid applicationGuid, int applicationInstallID);

		/// <summary>
		/// Asynchronously returns the statuses of everything ever installed across all Workspaces.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install/all/{start:int}/{length:int}")]
		[Obsolete("Use the SearchAsync or SearchApplicationAsync endpoints to all install records for an application")]
		Task<GetAllInstallStatusResponse> GetAllInstallStatusAsync(int workspaceID, int applicationID, int start, int length);

		/// <summary>
		/// Asynchronously returns the statuses of everything ever installed across all Workspaces.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/all/{start:int}/{length:int}")]
		[Obsolete("Use the SearchAsync or SearchApplicationAsync endpoints to all install records for an application")]
		Task<GetAllInstallStatusResponse> GetAllInstallStatusAsync(int workspaceID, Guid applicationGuid, int start, int length);

		/// <summary>
		/// Asynchronously returns the statuses of everything ever installed across all Workspaces.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install/all/{start:int}/{length:int}/{includeActions:bool}")]
		[Obsolete("Use the SearchAsync or SearchApplicationAsync endpoints to all install records for an application")]
		Task<GetAllInstallStatusResponse> GetAllInstallStatusAsync(int workspaceID, int applicationID, int start, int length, bool includeActions);

		/// <summary>
		/// Asynchronously returns the statuses of everything ever installed across all Workspaces.
		/// </summary>
		/// <remarks>
		/// Non-existent objects will be returned as null in the response model's Result array.
		/// </remarks>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		/// <param name="start">Paging start.</param>
		/// <param name="length">Paging lenght.</param>
		/// <param name="includeActions">Flag indicating if the respective install entry's actions need to be populated.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/all/{start:int}/{length:int}/{includeActions:bool}")]
		[Obsolete("Use the SearchAsync or SearchApplicationAsync endpoints to all install records for an application")]
		Task<GetAllInstallStatusResponse> GetAllInstallStatusAsync(int workspaceID, Guid applicationGuid, int start, int length, bool includeActions);

		/// <summary>
		/// Asynchronously returns the number of Workspaces that have an application installed more than once.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationID:int}/install/outdated-workspaces-count")]
		Task<GetOutdatedWorkspacesResponse> GetOutdatedWorkspacesCount(int workspaceID, int applicationID);

		/// <summary>
		/// Asynchronously returns the number of Workspaces that have an application installed more than once.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		/// <returns>Task containing response model</returns>
		[HttpGet]
		[Route("{applicationGuid:guid}/install/outdated-workspaces-count")]
		Task<GetOutdatedWorkspacesResponse> GetOutdatedWorkspacesCount(int workspaceID, Guid applicationGuid);

		/// <summary>
		/// Searches for a list of workspaces available to install an application to.
		/// NOTE: columns on queryOptions sort/filter are not validated. A bad field name will cause the query to fail
		/// </summary>  
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The Artifact ID of the Library Application to search against</param>
		/// <param name="queryOptions">Models the query options model used for filtering workspaces to search against</param>
		/// <param name="start">Paging start</param>
		/// <param name="length">Page length</param>
		/// <param name="includeActions">Flag indicating if the required action settings should be included in the api response</param>
		[HttpPost]
		[Route("{applicationID:int}/install/available-workspaces?{start:int}&{length:int}&{includeActions:bool}")]
		Task<ApplicationInstallSearchResponse> GetAvailableWorkspacesAsync(int workspaceID, int applicationID, QueryOptions queryOptions, int start = 1,
			int length = 10, bool includeActions = false);

		/// <summary>
		/// Searches for a list of workspaces available to install an application to.
		/// NOTE: columns on queryOptions sort/filter are not validated. A bad field name will cause the query to fail
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application to search against</param>
		/// <param name="queryOptions">Models the query options model used for filtering workspaces to search against</param>
		/// <param name="start">Paging start</param>
		/// <param name="length">Page length</param>
		/// <param name="includeActions">Flag indicating if the required action settings should be included in the api response</param>
		[HttpPost]
		[Route("{applicationGuid:guid}/install/available-workspaces?{start:int}&{length:int}&{includeActions:bool}")]
		Task<ApplicationInstallSearchResponse> GetAvailableWorkspacesAsync(int workspaceID, Guid applicationGuid, QueryOptions queryOptions, int start = 1,
			int length = 10, bool includeActions = false);

		/// <summary>
		/// Asynchronously searches application install entries for the requested query options.
		/// NOTE: columns on queryOptions sort/filter are not validated. A bad field name will cause the query to fail
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		[HttpPost]
		[Route("install/search?{start:int}&{length:int}&{includeActions:bool}")]
		Task<ApplicationInstallSearchResponse> SearchAsync(int workspaceID, QueryOptions queryOptions, int start = 1, int length = 10,
			bool includeActions = false);

		/// <summary>
		/// Asynchronously searches application install entries for the requested query options.
		/// NOTE: columns on queryOptions sort/filter are not validated. A bad field name will cause the query to fail
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is to return status results.</param>
		[HttpPost]
		[Route("{applicationID:int}/install/search?{start:int}&{length:int}&{includeActions:bool}")]
		Task<ApplicationInstallSearchResponse> SearchApplicationAsync(int workspaceID, int applicationID, QueryOptions queryOptions,
			int start = 1, int length = 10, bool includeActions = false);

		/// <summary>
		/// Asynchronously searches application install entries for the requested query options.
		/// NOTE: columns on queryOptions sort/filter are not validated. A bad field name will cause the query to fail
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is to return status results.</param>
		[HttpPost]
		[Route("{applicationGuid:guid}/install/search?{start:int}&{length:int}&{includeActions:bool}")]
		Task<ApplicationInstallSearchResponse> SearchApplicationAsync(int workspaceID, Guid applicationGuid, QueryOptions queryOptions,
			int start = 1, int length = 10, bool includeActions = false);

		/// <summary>
		/// Asynchronously cancels the Application Install Job associated with the provided ID.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to be canceled.</param>
		/// <returns>Task containing response model</returns>
		[HttpDelete]
		[Route("{applicationID:int}/install/{applicationInstallID:int}")]
		Task<CancelApplicationInstallResponse> CancelAsync(int workspaceID, int applicationID, int applicationInstallID);

		/// <summary>
		/// Asynchronously cancels the Application Install Job associated with the provided ID.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is installed</param>
		/// <param name="applicationInstallID">The ID of the Application Install Job that is to be canceled.</param>
		[HttpDelete]
		[Route("{applicationGuid:guid}/install/{applicationInstallID:int}")]
		Task<CancelApplicationInstallResponse> CancelAsync(int workspaceID, Guid applicationGuid, int applicationInstallID);

		/// <summary>
		/// Asynchronously multiple cancels the Application Install Jobs associated with the provided IDs.
		/// Only the supplied parameters are checked since they are the canonical set.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="applicationInstallIDs">The collection of application install IDs desired to cancel.</param>
		/// <returns>Task containing response model</returns>
		[HttpDelete]
		[Route("{applicationID:int}/install")]
		Task<CancelApplicationInstallResponse> CancelAsync(int workspaceID, int applicationID, List<int> applicationInstallIDs);

		/// <summary>
		/// Asynchronously multiple cancels the Application Install Jobs associated with the provided IDs.
		/// Only the supplied parameters are checked since they are the canonical set.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is being installed.</param>
		/// <param name="applicationInstallIDs">The collection of application install IDs desired to cancel.</param>
		/// <returns>Task containing response model</returns>
		[HttpDelete]
		[Route("{applicationGuid:guid}/install")]
		Task<CancelApplicationInstallResponse> CancelAsync(int workspaceID, Guid applicationGuid, List<int> applicationInstallIDs);

		/// <summary>
		/// Asynchronously multiple cancels the Application Install Jobs for an application, across all Workspaces.
		/// </summary>
		/// <param name="workspaceID">The ID of the Workspace that application install request was run against.</param>
		/// <param name="applicationID">The ID of the Library Application that is installed.</param>
		/// <returns>Task containing response model</returns>
		[HttpDelete]
		[Route("{applicationID:int}/install/all")]
		Task<CancelApplicationInstallResponse> CancelAllAsync(int workspaceID, int applicationID);

		/// <summary>
		/// Cancels the install request of a single application across all Workspaces.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements.</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is installed</param>
		[HttpDelete]
		[Route("{applicationGuid:guid}/install/all")]
		Task<CancelApplicationInstallResponse> CancelAllAsync(int workspaceID, Guid applicationGuid);

		#endregion

		#region " Validate "

		/// <summary>
		/// Validates that the application to install exists in all workspaces that are targeted that are not installed already.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="workspaceIDs">A unique list of workspace Ids</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationID:int}/install/validate")]
		Task<List<ValidationResult>> ValidateApplicationInstallation(int workspaceID, int applicationID, List<int> workspaceIDs);

		/// <summary>
		/// Validates that the application to install exists in all workspaces that are targeted that are not installed already.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is being installed.</param>
		/// <param name="workspaceIDs">A unique list of workspace Ids</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationGuid:guid}/install/validate")]
		Task<List<ValidationResult>> ValidateApplicationInstallation(int workspaceID, Guid applicationGuid, List<int> workspaceIDs);

		/// <summary>
		/// Validates that the application to install exists in all workspaces that are targeted that are not installed already (all workspaces or all but workspaces listed)
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="applicationID">The ID of the Library Application that is being installed.</param>
		/// <param name="targetWorkspaces">Configuration for which workspaces to target</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationID:int}/install/validate/all")]
		Task<List<ValidationResult>> ValidateApplicationInstallation(int workspaceID, int applicationID, ApplicationInstallTargetOption targetWorkspaces);

		/// <summary>
		/// Validates that the application to install exists in all workspaces that are targeted that are not installed already (all workspaces or all but workspaces listed)
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="applicationGuid">The GUID of the Library Application that is being installed.</param>
		/// <param name="targetWorkspaces">Configuration for which workspaces to target</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("{applicationGuid:guid}/install/validate/all")]
		Task<List<ValidationResult>> ValidateApplicationInstallation(int workspaceID, Guid applicationGuid, ApplicationInstallTargetOption targetWorkspaces);

		/// <summary>
		/// Validates whether the application in the stream can be installed. 
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="rapStream">Stream containing the rap to use for validation</param>		
		/// <param name="workspaceIDs">The workspace ids.</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("install/validate")]
		Task<List<ValidationResult>> ValidateApplicationInstallation(int workspaceID, IKeplerStream rapStream, List<int> workspaceIDs);

		/// <summary>
		/// Validates that the application to install exists in all workspaces that are targeted that are not installed already (all workspaces or all but workspaces listed)
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="rapStream">Stream containing the rap to use for validation</param>		
		/// <param name="targetWorkspaces">The target workspaces.</param>
		/// <returns>Task containing response model</returns>
		[HttpPost]
		[Route("install/validate/all")]
		Task<List<ValidationResult>> ValidateApplicationInstallation(int workspaceID, IKeplerStream rapStream, ApplicationInstallTargetOption targetWorkspaces);

		/// <summary>
		/// Analyzes a list of names for any naming artifacts that already exist in the target workspace and
		/// recommends changes to the names to resolve the conflict.
		/// A name pair is required for all requests, where the key is the artifact being checked and the value
		/// is what the caller wants the name to be or Options.TokenValue is what the caller wants the name to be
		/// if a token is being used.
		/// </summary>
		/// <param name="workspaceID">Kepler contractual requirements</param>
		/// <param name="nameValidationItems">The items to validate</param>
		/// <returns>List of validation responses</returns>
		[HttpPost]
		[Route("install/conflict/validate-names")]
		Task<List<NameValidationResponse>> IsNameAvailable(int workspaceID, List<NameValidationRequest> nameValidationItems);

		#endregion
	}
}
