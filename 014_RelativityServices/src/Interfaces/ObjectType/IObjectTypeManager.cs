using Relativity.Kepler.Services;
using Relativity.Services.Interfaces.ObjectType.Models;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.ObjectType
{
	/// <summary>
	/// Service contract for object types of one workspace, all routed under
	/// workspace/{workspaceID}/objecttypes. CreateAsync returns the new object type's artifact ID.
	/// The two UpdateAsync overloads share one PUT route, and the one taking lastModifiedOn carries
	/// the caller's last-seen modification time as a concurrency guard. GetDependencyList is meant
	/// to be called before DeleteAsync so the dependent objects can be shown first. The flagged
	/// ReadAsync encodes both bools in the path, for example 12/true/true.
	/// GetAvailableParentObjectTypesAsync takes only the workspace, because the candidate parents
	/// do not depend on a selected type.
	/// </summary>
	[WebService("Object Type Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/{workspaceID:int}/objecttypes")]
    public interface IObjectTypeManager : System.IDisposable
	{
	    /// <summary>
	    /// Creates a new object type.
	    /// </summary>
	    /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
	    /// <param name="objectTypeRequest">Object type request</param>
	    [HttpPost]
		[Route("")]
		Task<int> CreateAsync(int workspaceID, ObjectTypeRequest objectTypeRequest);

		/// <summary>
		/// <para>Retrieves the properties of an object type by its artifact ID.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectTypeID">Object type artifact ID</param>
		[HttpGet]
		[Route("{objectTypeID:int}")]
		Task<ObjectTypeResponse> ReadAsync(int workspaceID, int objectTypeID);

		/// <summary>
		/// <para>Retrieves object type information about the specified object type by its artifact ID.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectTypeID">Object type artifact ID</param>
		/// <param name="includeMetadata">If true, the response includes the object type's metadata.</param>
		/// <param name="includeActions">If true, the response includes the object type's actions.</param>
        [HttpGet]
        [Route("{objectTypeID:int}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<ObjectTypeResponse> ReadAsync(int workspaceID, int objectTypeID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// <para>Update an object type.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectTypeID">Object type artifact ID</param>
		/// <param name="objectTypeRequest">The request object used to create/modify the object type.</param>
		[HttpPut]
        [Route("{objectTypeID:int}")]
        Task UpdateAsync(int workspaceID, int objectTypeID, ObjectTypeRequest objectTypeRequest);

		/// <summary>
		/// <para>Update an object type.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectTypeID">Object type artifact ID</param>
		/// <param name="objectTypeRequest">The request object used to create/modify the object type.</param>
		/// <param name="lastModifiedOn">When the object type was last modified prior to this update.</param>
		[HttpPut]
        [Route("{objectTypeID:int}")]
        Task UpdateAsync(int workspaceID, int objectTypeID, ObjectTypeRequest objectTypeRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Delete an object type
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectTypeID">Object type artifact ID</param>
		[HttpDelete]
		[Route("{objectTypeID:int}")]
		Task DeleteAsync(int workspaceID, int objectTypeID);

		/// <summary>
		/// Get list of available parent object types
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		[HttpGet]
		[Route("availableparentobjecttypes")]
		Task<List<ObjectTypeIdentifier>> GetAvailableParentObjectTypesAsync(int workspaceID);

		/// <summary>
		/// <para>Retrieves a list of dependent objects prior to deleting the object type.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectTypeID">Object type artifact ID</param>
		[HttpGet]
		[Route("{objectTypeID:int}/dependencylist")]
		Task<List<Dependency>> GetDependencyList(int workspaceID, int objectTypeID);
	}
}
