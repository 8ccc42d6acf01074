using Relativity.Kepler.Services;
using Relativity.Services.Interfaces.Layout.Models;
using Relativity.Services.Interfaces.Shared.Models;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.Layout
{
	/// <summary>
	/// This is the Layout Manager service, used to manage layouts in Relativity.
	/// </summary>
	[WebService("Layout Manager")]
	[ServiceAudience(Audience.Public)]
	[RoutePrefix("workspace/{workspaceID:int}/layouts")]
	public interface ILayoutManager : IDisposable
	{
		/// <summary>
		/// Creates a new Layout
		/// </summary>
		/// <param name="workspaceID">The workspace ID containing the layout</param>
		/// <param name="layoutRequest">The layout object to create</param>
		/// <returns>The created Layout object</returns>
		[HttpPost]
		[Route("")]
		Task<LayoutResponse> CreateAsync(int workspaceID, LayoutRequest layoutRequest);

		/// <summary>
		/// Reads an existing layout
		/// </summary>
		/// <param name="workspaceID">The workspace ID containing the layout</param>
		/// <param name="layoutID">The Artifact ID of the layout</param>
		[HttpGet]
		[Route("{layoutID:int}")]
		Task<LayoutResponse> ReadAsync(int workspaceID, int layoutID);

		/// <summary>
		/// Read a layout by ID
		/// </summary>
		/// <param name="workspaceID">The workspace ID containing the layout</param>
		/// <param name="layoutID">The Artifact ID of the layout</param>
		/// <param name="includeMetadata">Includes the metadata when true.</param>
		/// <param name="includeActions">Includes the actions the user can take with the Layout when true</param>
		/// <returns>Layout response containing metadata for the layout</returns>
		[HttpGet]
		[Route("{layoutID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<LayoutResponse> ReadAsync(int workspaceID, int layoutID, bool includeMetadata, bool includeActions);

		/// <inheritdoc cref="UpdateAsync(int,int,Relativity.Services.Interfaces.Layout.Models.LayoutRequest,System.DateTime)"/>
		[HttpPut]
		[Route("{layoutID:int}")]
		Task<LayoutResponse> UpdateAsync(int workspaceID, int layoutID, LayoutRequest layoutRequest);

		/// <summary>
		/// Updates an existing layout if it was not modified in the time between the last modified time and now.
		/// </summary>
		/// <param name="workspaceID">The workspace ID containing the layout</param>
		/// <param name="layoutID">The Artifact ID of the Layout to update</param>
		/// <param name="layoutRequest">The layout object to update</param>
		/// <param name="lastModifiedOn">The last date and time that the layout was modified</param>
		[HttpPut]
		[Route("{layoutID:int}")]
		Task<LayoutResponse> UpdateAsync(int workspaceID, int layoutID, LayoutRequest layoutRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes an existing Layout from ObjectType
		/// </summary>
		/// <param name="workspaceID">The workspace ID containing the layout</param>
		/// <param name="layoutID">The layout ID</param>
		[HttpDelete]
		[Route("{layoutID:int}")]
		Task DeleteAsync(int workspaceID, int layoutID);

		/// <summary>
		/// Returns all of the eligible owners of Layouts
		/// </summary>
		/// <param name="workspaceID">The workspace ID containing the layout</param>
		[HttpGet]
		[Route("eligible-owners")]
		Task<List<DisplayableObjectIdentifier>> GetEligibleOwnersAsync(int workspaceID);
	}
}
