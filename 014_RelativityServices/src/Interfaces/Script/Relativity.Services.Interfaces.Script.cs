using Relativity.Kepler.Services;
using Relativity.Kepler.Transport;
using Relativity.Services.DataContracts.DTOs;
using Relativity.Services.Interfaces.Scripts.Models;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.Script
{
	/// <summary>
	/// Represents the service for managing and running scripts.
	/// </summary>
	[WebService("Script Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/scripts")]
	public interface IScriptManager : IDisposable
	{
		/// <summary>
		/// Import a script file.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptImportRequest">The request package for importing a script file.</param>
		/// <returns>The artifact ID of the imported script.</returns>
		[HttpPost]
		[Route("import")]
		Task<int> ImportAsync(int workspaceID, ScriptImportRequest scriptImportRequest);

		/// <summary>
		/// Create a script artifact.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptRequest">The full info to create a script artifact.</param>
		/// <returns>The artifact ID of the created script.</returns>
		[HttpPost]
		[Route("")]
		Task<int> CreateAsync(int workspaceID, ScriptRequest scriptRequest);

		/// <summary>
		/// Read a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is requested.</param>
		/// <returns>The requested script.</returns>
		[HttpGet]
		[Route("{scriptID:int}")]
		Task<ScriptResponse> ReadAsync(int workspaceID, int scriptID);

		/// <summary>
		/// Read a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is requested.</param>
		/// <param name="includeMetadata">Set true to include metadata in the response.</param>
		/// <param name="includeActions">Set true to include actions in the response.</param>
		/// <returns>The requested script.</returns>
		[HttpGet]
		[Route("{scriptID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<ScriptResponse> ReadAsync(int workspaceID, int scriptID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Update a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is set.</param>
		/// <param name="scriptRequest">The updated script info.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpPut]
		[Route("{scriptID:int}")]
		Task UpdateAsync(int workspaceID, int scriptID, ScriptRequest scriptRequest);

		/// <summary>
		/// Update a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is set.</param>
		/// <param name="scriptRequest">The updated script info.</param>
		/// <param name="lastModifiedOn">LastModifiedOn is used for concurrent editing of the artifact. If the lastModifiedOn is provided, we'll check to see if the artifact has been changed since that time before saving the artifact.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpPut]
		[Route("{scriptID:int}")]
		Task UpdateAsync(int workspaceID, int scriptID, ScriptRequest scriptRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Delete the script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is deleted.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpDelete]
		[Route("{scriptID:int}")]
		Task DeleteAsync(int workspaceID, int scriptID);

		/// <summary>
		/// Get script parameters.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script artifact.</param>
		/// <returns>A list of script parameters.</returns>
		[HttpGet]
		[Route("{scriptID:int}/parameters")]
		Task<List<ScriptParameterDetails>> GetScriptParametersAsync(int workspaceID, int scriptID);

		/// <summary>
		/// Preview a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is previewed.</param>
		/// <param name="inputs">A list of script input parameters.</param>
		/// <returns>An HTML preview of the script input.</returns>
		[HttpPost]
		[Route("{scriptID:int}/preview")]
		Task<string> PreviewScriptAsync(int workspaceID, int scriptID, List<ScriptInput> inputs);

		/// <summary>
		/// Preview a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is previewed.</param>
		/// <param name="inputs">A list of script input parameters.</param>
		/// <param name="timeZoneOffset">The user timezone offset.</param>
		/// <returns>An HTML preview of the script input.</returns>
		[HttpPost]
		[Route("{scriptID:int}/preview")]
		Task<string> PreviewScriptAsync(int workspaceID, int scriptID, List<ScriptInput> inputs, double timeZoneOffset);

		/// <summary>
		/// Preview a script.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is previewed.</param>
		/// <param name="inputs">A list of script input parameters.</param>
		/// <param name="timeZoneSpan">The script's timezone.</param>
		/// <returns>An HTML preview of the script input.</returns>
		[HttpPost]
		[Route("{scriptID:int}/preview")]
		Task<string> PreviewScriptAsync(int workspaceID, int scriptID, List<ScriptInput> inputs, TimeSpan timeZoneSpan);

		/// <summary>
		/// Queue a script run job.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="scriptID">The ID of the script that is run.</param>
		/// <param name="inputs">A list of script input parameters.</param>
		/// <param name="timeZoneOffset">The user timezone offset.</param>
		/// <returns>The script run job ID, and a list of script output action jobs.</returns>
		[HttpPost]
		[Route("{scriptID:int}/run")]
		Task<EnqueueRunJobResponse> EnqueueRunJobAsync(int workspaceID, int scriptID, List<ScriptInput> inputs, double timeZoneOffset);

		/// <summary>
		/// Read the script run job request status.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <returns>The status of the script run job and the script action jobs in the run job.</returns>
		[HttpGet]
		[Route("runs/{runJobID:guid}")]
		Task<RunJob> ReadRunJobAsync(int workspaceID, Guid runJobID);

		/// <summary>
		/// Queries the action job results.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="actionIndex">The action index in the script run job.</param>
		/// <param name="actionQueryRequest">The action query request.</param>
		/// <param name="start">The query start index.</param>
		/// <param name="length">The query length.</param>
		/// <returns>The action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/actions/{actionIndex:int}/query-results")]
		Task<ActionResultsQueryResponse> QueryActionJobResultsAsync(int workspaceID, Guid runJobID, int actionIndex, ActionQueryRequest actionQueryRequest, int start, int length);

		/// <summary>
		///     Export the action results as CSV or HTML through Kepler.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="actionIndex">The action index in the script run job.</param>
		/// <param name="actionExportRequest">The export settings.</param>
		/// <returns>Stream of action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/actions/{actionIndex:int}/export")]
		Task<IKeplerStream> ExportActionResultsAsync(int workspaceID, Guid runJobID, int actionIndex, ExportActionResultsRequest actionExportRequest);

		/// <summary>
		///     Export the action results as CSV or HTML through Kepler.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="actionIndex">The action index in the script run job.</param>
		/// <param name="actionExportRequest">The export settings.</param>
		/// <param name="progress">Progress sent back to the client.</param>
		/// <returns>Stream of action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/actions/{actionIndex:int}/export")]
		Task<IKeplerStream> ExportActionResultsAsync(int workspaceID, Guid runJobID, int actionIndex, ExportActionResultsRequest actionExportRequest, IProgress<ProgressReport> progress);

		/// <summary>
		///     Export the action results as CSV or HTML through Kepler.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="actionIndex">The action index in the script run job.</param>
		/// <param name="actionExportRequest">The export settings.</param>
		/// <param name="cancel">Cancellation requested.</param>
		/// <param name="progress">Progress sent back to the client.</param>
		/// <returns>Stream of action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/actions/{actionIndex:int}/export")]
		Task<IKeplerStream> ExportActionResultsAsync(int workspaceID, Guid runJobID, int actionIndex, ExportActionResultsRequest actionExportRequest, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		///     Export the Script run job output report through Kepler.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="scriptExportRequest">The export settings.</param>
		/// <returns>Stream of action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/export")]
		Task<IKeplerStream> ExportScriptReportAsync(int workspaceID, Guid runJobID, ExportScriptReportRequest scriptExportRequest);

		/// <summary>
		///     Export the Script run job output report through Kepler.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="scriptExportRequest">The export settings.</param>
		/// <param name="progress">Progress sent back to the client.</param>
		/// <returns>Stream of action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/export")]
		Task<IKeplerStream> ExportScriptReportAsync(int workspaceID, Guid runJobID, ExportScriptReportRequest scriptExportRequest, IProgress<ProgressReport> progress);

		/// <summary>
		///     Export the Script run job output report through Kepler.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <param name="scriptExportRequest">The export settings.</param>
		/// <param name="cancel">Cancellation requested.</param>
		/// <param name="progress">Progress sent back to the client.</param>
		/// <returns>Stream of action job results.</returns>
		[HttpPost]
		[Route("runs/{runJobID:guid}/export")]
		Task<IKeplerStream> ExportScriptReportAsync(int workspaceID, Guid runJobID, ExportScriptReportRequest scriptExportRequest, CancellationToken cancel, IProgress<ProgressReport> progress);

		/// <summary>
		/// Cleanup run job.
		/// </summary>
		/// <param name="workspaceID">The ID of the workspace the script is associated.</param>
		/// <param name="runJobID">The ID of the script run job.</param>
		/// <returns>A task that represents the asynchronous operation.</returns>
		[HttpDelete]
		[Route("runs/{runJobID:guid}")]
		Task CleanupRunJobAsync(int workspaceID, Guid runJobID);
	}
}
