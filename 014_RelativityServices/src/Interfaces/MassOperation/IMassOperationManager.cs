namespace Relativity.Services.Interfaces.MassOperation
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;
	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.MassOperation.Models;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Provides services that work with Mass Operations in Relativity.
	/// </summary>
	[WebService("Mass Operation Manager")]
	[RoutePrefix("workspace/{workspaceID:int}")]
    [ServiceAudience(Audience.Public)]
    public interface IMassOperationManager : IDisposable
    {
		/// <summary>
		/// Creates a new Custom Page Mass Operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationRequest">The Custom Page Mass Operation.</param>
		/// <returns>
		/// Returns the artifact ID of the Custom Page Mass Operation that was created.
		/// </returns>
		[HttpPost]
        [Route("custompagemassoperations")]
        Task<int> CreateAsync(int workspaceID, CustomPageMassOperationRequest massOperationRequest);

		/// <summary>
		/// Creates a new Event Handler Mass Operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationRequest">The Event Handler Mass Operation.</param>
		/// <returns>
		/// Returns the artifact ID of the Event Handler Mass Operation that was created.
		/// </returns>
		[HttpPost]
        [Route("eventhandlermassoperations")]
        Task<int> CreateAsync(int workspaceID, EventHandlerMassOperationRequest massOperationRequest);

		/// <summary>
		/// Reads a Mass Operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		/// <returns>
		/// Returns the <see cref="MassOperationResponse" /> response object.
		/// </returns>
		[HttpGet]
		[Route("massoperations/{massOperationID:int}")]
        Task<MassOperationResponse> ReadMassOperationAsync(int workspaceID, int massOperationID);

		/// <summary>
		/// Reads a Mass Operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		/// <param name="includeMetadata">Will hydrate the metadata properties on the <see cref="MassOperationResponse" /> response if true. Defaults to false.</param>
		/// <param name="includeActions">Will hydrate the <see cref="MassOperationResponse.Actions" /> navigation property if true. Defaults to false.</param>
		/// <returns>
		/// Returns the <see cref="MassOperationResponse" /> response object.
		/// </returns>
		[HttpGet]
		[Route("massoperations/{massOperationID:int}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<MassOperationResponse> ReadMassOperationAsync(int workspaceID, int massOperationID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Updates a custom page mass operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		/// <param name="massOperationRequest">The custom page mass operation to update.</param>
		[HttpPut]
		[Route("custompagemassoperations/{massOperationID:int}")]
        Task UpdateAsync(int workspaceID, int massOperationID, CustomPageMassOperationRequest massOperationRequest);

		/// <summary>
		/// Updates a custom page mass operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		/// <param name="massOperationRequest">The custom page mass operation to update.</param>
		/// <param name="lastModifiedOn">The last timestamp this artifact was modified. This is used for optimistic concurrency checks.</param>
		[HttpPut]
		[Route("custompagemassoperations/{massOperationID:int}")]
        Task UpdateAsync(int workspaceID, int massOperationID, CustomPageMassOperationRequest massOperationRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Updates an event handler mass operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		/// <param name="massOperationRequest">The event handler mass operation to update.</param>
		[HttpPut]
		[Route("eventhandlermassoperations/{massOperationID:int}")]
        Task UpdateAsync(int workspaceID, int massOperationID, EventHandlerMassOperationRequest massOperationRequest);

		/// <summary>
		/// Updates an event handler mass operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		/// <param name="massOperationRequest">The event handler mass operation to update.</param>
		/// <param name="lastModifiedOn">The last timestamp this artifact was modified. This is used for optimistic concurrency checks.</param>
		[HttpPut]
		[Route("eventhandlermassoperations/{massOperationID:int}")]
        Task UpdateAsync(int workspaceID, int massOperationID, EventHandlerMassOperationRequest massOperationRequest, DateTime lastModifiedOn);

		/// <summary>
		/// Deletes a Mass Operation.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="massOperationID">The Mass Operation artifact ID.</param>
		[HttpDelete]
		[Route("massoperations/{massOperationID:int}")]
        Task DeleteAsync(int workspaceID, int massOperationID);

		/// <summary>
		/// Retrieves a list of available <see cref="Relativity.Services.ObjectType.RelativityObjectType" /> objects for Mass Operation selection.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <returns>
		/// Returns the available objects for Mass Operation selection.
		/// </returns>
		[HttpPost]
        [Route("massoperations/availableobjecttypes")]
        Task<List<ObjectTypeIdentifier>> GetAvailableObjectTypeAsync(int workspaceID);

		/// <summary>
		/// Retrieves a list of available <see cref="MassOperationEventHandlerResponse" /> for Mass Operation selection.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <returns>
		/// Returns the available Event Handlers for Mass Operation selection.
		/// </returns>
		[HttpPost]
        [Route("eventhandlermassoperations/availableeventhandlers")]
        Task<List<MassOperationEventHandlerResponse>> GetAvailableEventHandlersAsync(int workspaceID);

		/// <summary>
		/// Retrieves a list of available <see cref="MassOperationLayoutResponse" /> for Mass Operation selection against a specific <see cref="ObjectTypeIdentifier" />.
		/// </summary>
		/// <param name="workspaceID">The workspace ID.</param>
		/// <param name="objectType"> The object type to filter the available layouts against. </param>
		/// <returns>
		/// Returns the available layouts for Mass Operation selection.
		/// </returns>
		[HttpPost]
        [Route("eventhandlermassoperations/availablelayouts")]
        Task<List<MassOperationLayoutResponse>> GetAvailableLayoutsAsync(int workspaceID, ObjectTypeIdentifier objectType);
    }
}
