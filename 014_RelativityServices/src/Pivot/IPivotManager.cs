using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Relativity.Services.Field;
using Relativity.Services.Objects.DataContracts;
using Relativity.Kepler.Services;
using Relativity.Services.PivotProfile;

namespace Relativity.Services.Pivot
{
	/// <summary>
	/// Provides methods for all things pivot.
	/// </summary>
	[WebService("Pivot Manager")]
	[ServiceAudience(Audience.Public)]
	public interface IPivotManager : System.IDisposable
	{
		// Pivot functionality

		/// <summary>
		/// Executes search using search criteria input values in the Dashboard DTO and the artifacts found with visibility and security permissions applied.
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		/// <param name="settings">The pivot settings object including arguments required to pivot.</param>
		/// <returns>
		/// The result set returned contains a simple summary; Dictionary(fieldValue, fieldCount). Example(Search: firstName = "Bob")
		/// { Dictionary(Key: (fieldValue)"bob", (fieldCount)"8"), Dictionary(Key: (fieldValue)"bobby", (fieldCount)"8"), Dictionary(Key: (fieldValue)"bobo", (fieldCount)"1")}.
		/// They can be sorted any way we want (by count or value). Another important note is we should not have modifier triggers. We should treat them as if the
		/// user had actually made the search and then decided to pivot (LIKE a search ... since "bobby and bobo" came back in the results).
		/// </returns>
		Task<PivotResultSet> ExecuteAsync(int workspaceId, PivotSettings settings);

		/// <summary>
		/// <inheritdoc cref="ExecuteAsync(int,PivotSettings)" />
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		Task<PivotResultSet> ExecuteAsync(int workspaceId, PivotSettings settings, CancellationToken cancel);

		/// <summary>
		/// <inheritdoc cref="ExecuteAsync(int,PivotSettings)" />
		/// </summary>
		/// <param name="progress">Gets the progress status string from the method.</param>
		Task<PivotResultSet> ExecuteAsync(int workspaceId, PivotSettings settings, IProgress<string> progress);

		/// <summary>
		/// <inheritdoc cref="ExecuteAsync(int,PivotSettings,IProgress{System.String})" />
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		/// <param name="progress">Gets the progress status string from the method.</param>
		Task<PivotResultSet> ExecuteAsync(int workspaceId, PivotSettings settings, CancellationToken cancel, IProgress<string> progress);
		
		/// <summary>
		/// Executes the pivot and maps the result set to the tabular excel sheet as if timestamps are disabled
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		/// <param name="dashboard">the dashboard configuration describing the fields to group by and pivot on</param>
		/// <param name="objectSetQuery">A query that defines the set of objects on which to pivot</param>
		/// <returns>The result set contains a list of column headers and a list of row data along with the dashboard name</returns>
		Task<PivotExportResult> ExecuteExportAsync(int workspaceId, PivotProfile.Dashboard dashboard, Query objectSetQuery);

		/// <summary>
		/// <inheritdoc cref="ExecuteExportAsync(int,PivotProfile.Dashboard,Query)" />
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		Task<PivotExportResult> ExecuteExportAsync(int workspaceId, PivotProfile.Dashboard dashboard, Query objectSetQuery, CancellationToken cancel);

		/// <summary>
		/// <inheritdoc cref="ExecuteExportAsync(int,PivotProfile.Dashboard,Query)" />
		/// </summary>
		/// <param name="progress">Gets the progress status string from the method.</param>
		Task<PivotExportResult> ExecuteExportAsync(int workspaceId, PivotProfile.Dashboard dashboard, Query objectSetQuery, IProgress<string> progress);

		/// <summary>
		/// <inheritdoc cref="ExecuteExportAsync(int,PivotProfile.Dashboard,Query,IProgress{System.String})" />
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		/// <param name="progress">Gets the progress status string from the method.</param>
		Task<PivotExportResult> ExecuteExportAsync(int workspaceId, PivotProfile.Dashboard dashboard, Query objectSetQuery, CancellationToken cancel, IProgress<string> progress);

		/// <summary>
		/// Executes a pivot profile and returns a result set summarizing the tallies for the pivot on field for the given set of artifacts being pivoted on.
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		/// <param name="pivotProfileId">id of the pivot profile to be used to identify settings</param>
		/// <param name="objectSetQuery">A query that defines the set of objects on which to pivot</param>
		/// <returns>The result set returned contains a simple summary; Dictionary(fieldValue, fieldCount)</returns>
		Task<PivotResultSet> ExecutePivotProfileAsync(int workspaceId, int pivotProfileId, Query objectSetQuery);

		/// <summary>
		/// <inheritdoc cref="ExecutePivotProfileAsync(int,int,Query)" />
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		Task<PivotResultSet> ExecutePivotProfileAsync(int workspaceId, int pivotProfileId, Query objectSetQuery, CancellationToken cancel);

		/// <summary>
		/// <inheritdoc cref="ExecutePivotProfileAsync(int,int,Query)" />
		/// </summary>
		/// <param name="progress">Gets the progress status string from the method.</param>
		Task<PivotResultSet> ExecutePivotProfileAsync(int workspaceId, int pivotProfileId, Query objectSetQuery, IProgress<string> progress);

		/// <summary>
		/// <inheritdoc cref="ExecutePivotProfileAsync(int,int,Query,IProgress{System.String})" />
		/// </summary>
		/// <param name="cancel">The task will cancel if the method is called before it completes.</param>
		/// <param name="progress">Gets the progress status string from the method.</param>
		Task<PivotResultSet> ExecutePivotProfileAsync(int workspaceId, int pivotProfileId, Query objectSetQuery, CancellationToken cancel, IProgress<string> progress);

		/// <summary>
		/// Data results in a data grid can be grouped by a field:
		/// 
		/// var artifacts = new List&lt;RelativityObject&gt;;
		/// foreach (var field in profile.Dashboard.GroupByFields)
		///		{
		///			if (!artifacts.Any(x => x.ArtifactID == field.ArtifactID))
		///			{
		///				artifacts.Add(new RelativityObject(field.ArtifactID));
		///			}
		///		}
		///		
		/// By including the above code in your query request you will be retrieving all of the group by fields on the profile. This is required 
		/// because this is the only way to retrieve the rowset for the data grid.
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		/// <param name="artifactTypeId">The value of the artifact type.</param>
		/// <returns>Returns a list of Fields that are able to be grouped by.</returns>
		Task<List<Relativity.Services.Field.FieldRef>> GetFieldsForGroupByAsync(int workspaceId, int artifactTypeId);

		/// <summary>
		/// Data results in a data grid can be related or shown to be in collaboration with a field.
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		/// <param name="artifactTypeId">The value of the artifact type.</param>
		/// <returns>Returns a list of Fields that are able to be pivoted on.</returns>
		Task<List<Relativity.Services.Field.FieldRef>> GetFieldsForPivotOnAsync(int workspaceId, int artifactTypeId);

		/// <summary>
		/// Updates a single Pivot profile from the Relativity application
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		/// <param name="profile">The profile to update</param>
		/// <returns>Returns the new profile that was saved to the system.</returns>
		Task<PivotProfileRef> UpdateProfileAsync(int workspaceId, PivotProfileRef profile);

		/// <summary>
		/// Create a Pivot profile
		/// </summary>
		/// <param name="workspaceId">The context of the caller.</param>
		Task<PivotProfileRef> CreateProfileAsync(int workspaceId, PivotProfileRef profile);
	}
}
