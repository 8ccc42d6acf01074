namespace Relativity.Services.Interfaces.Choice
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;
	using Relativity.Kepler.Services;
	using Relativity.Services.Interfaces.Choice.Models;
	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Describes the interface for the choice manager.
	/// </summary>
	[WebService("Choices Manager")]
	[RoutePrefix("workspace/{workspaceID:int}/" + ChoiceConstants.CHOICE_ROUTE)]
	[ServiceAudience(Relativity.Kepler.Services.Audience.Public)]
	public interface IChoiceManager : System.IDisposable
	{
		/// <summary>
		/// Set up choice hierarchy instance.
		/// </summary>
		/// <returns>
		/// The artifact Id of the created object
		/// </returns>
		[HttpPost, Route("")]
		Task<int> CreateAsync(int workspaceID, ChoiceRequest choiceRequest);

		/// <summary>
		/// An overload that allows you to create multiple ChoiceHierarchyDTO objects in one call.
		/// </summary>
		/// <returns>
		/// MassCreateChoiceResponse
		/// </returns>
		[HttpPost, Route("")]
		Task<MassCreateChoiceResponse> CreateAsync(int workspaceID, MassCreateChoiceRequest massCreateChoiceRequest);

		/// <summary>
		/// Get all details related to the chice hierarchy including child/parent options and name.
		/// </summary>
		/// <returns>
		/// The readResult containing the ChoiceHierarchyDTO
		/// </returns>
		[HttpGet, Route("{choiceID:int}")]
		Task<ChoiceResponse> ReadAsync(int workspaceID, int choiceID);

		/// <summary>
		/// Get all details related to the chice hierarchy including child/parent options and name.
		/// </summary>
		/// <returns>
		/// The readResult containing the ChoiceHierarchyDTO
		/// </returns>
		[HttpGet, Route("{choiceGuid:guid}")]
		Task<ChoiceResponse> ReadAsync(int workspaceID, Guid choiceGuid);

		/// <summary>
		/// Get all details related to the chice hierarchy including child/parent options and name.
		/// </summary>
		/// <param name="includeMetadata">Bool flag indicating if metadata should be included on the object.</param>
		/// <param name="includeActions">Bool flag indicating if actions should be included on the object.</param>
		/// <returns>
		/// The readResult containing the ChoiceHierarchyDTO
		/// </returns>
		[HttpGet, Route("{choiceID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<ChoiceResponse> ReadAsync(int workspaceID, int choiceID, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Get all details related to the chice hierarchy including child/parent options and name.
		/// </summary>
		/// <param name="includeMetadata">Bool flag indicating if metadata should be included on the object.</param>
		/// <param name="includeActions">Bool flag indicating if actions should be included on the object.</param>
		/// <returns>
		/// The readResult containing the ChoiceHierarchyDTO
		/// </returns>
		[HttpGet, Route("{choiceGuid:guid}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<ChoiceResponse> ReadAsync(int workspaceID, Guid choiceGuid, bool includeMetadata, bool includeActions);

		/// <summary>
		/// Update an existing choice.
		/// Optimistic update where only changed properties are updated on the server side.
		/// </summary>
		[HttpPut, Route("{choiceID:int}")]
		Task UpdateAsync(int workspaceID, int choiceID, ChoiceRequest choiceRequest);

		/// <summary>
		/// Update an existing choice.
		/// Optimistic update where only changed properties are updated on the server side.
		/// </summary>
		[HttpPut, Route("{choiceID:int}")]
		Task UpdateAsync(int workspaceID, int choiceID, ChoiceRequest choiceRequest, string objectVersionToken);

		/// <summary>
		/// Update an existing choice.
		/// Optimistic update where only changed properties are updated on the server side.
		/// </summary>
		[HttpPut, Route("{choiceGuid:guid}")]
		Task UpdateAsync(int workspaceID, Guid choiceGuid, ChoiceRequest choiceRequest);

		/// <summary>
		/// Update an existing choice.
		/// Optimistic update where only changed properties are updated on the server side.
		/// </summary>
		[HttpPut, Route("{choiceGuid:guid}")]
		Task UpdateAsync(int workspaceID, Guid choiceGuid, ChoiceRequest choiceRequest, string objectVersionToken);

		/// <summary>
		/// An overload that allows you to update multiple Choices in one call.
		/// </summary>
		[HttpPut, Route("")]
		Task<MassActionChoiceResponse> UpdateAsync(int workspaceID, MassUpdateChoiceRequest[] massUpdateChoices);

		/// <summary>
		/// An overload that allows you to update multiple Choices in one call.
		/// </summary>
		/// <param name="cancel">An override for the service disconnect cancellation token.</param>
		/// <param name="progress"><see cref="IProgress{int}"/> that is fired as each object is uploaded.</param>
		[HttpPut, Route("")]
		Task<MassActionChoiceResponse> UpdateAsync(
			int workspaceID,
			MassUpdateChoiceRequest[] massUpdateChoices,
			System.Threading.CancellationToken cancel,
			IProgress<DataContracts.DTOs.ProgressReport> progress);

		/// <summary>
		/// This method attempts to move the choice and any sub choices to the recycle bin
		/// </summary>
		[HttpDelete, Route("{choiceID:int}")]
		Task DeleteAsync(int workspaceID, int choiceID);

		/// <summary>
		/// This method attempts to move the choice and any sub choices to the recycle bin
		/// </summary>
		[HttpDelete, Route("{choiceGuid:guid}")]
		Task DeleteAsync(int workspaceID, Guid choiceGuid);

		/// <summary>
		/// An overload that allows you to delete multiple Choices in one call.
		/// </summary>
		[HttpDelete, Route("")]
		Task<MassActionChoiceResponse> DeleteAsync(int workspaceID, MassDeleteChoiceRequest massDeleteRequest);


		/// <summary>
		/// POST because the field identifier is an ObjectIdentifier sent in the body; lists the
		/// choices that can be a parent for the given field.
		/// </summary>
		[HttpPost, Route("parents")]
		Task<List<DisplayableObjectIdentifier>> GetAvailableParentsListAsync(int workspaceID, ObjectIdentifier fieldIdentifier);

		/// <summary>
		/// Shares the parents path with the GUID overload below; the int and guid route constraints
		/// decide which one serves a request.
		/// </summary>
		[HttpGet, Route("{choiceID:int}/parents")]
		Task<List<DisplayableObjectIdentifier>> GetAvailableParentsListAsync(int workspaceID, int choiceID);

		/// <summary>
		/// The GUID form of the same lookup, for a choice known only by GUID.
		/// </summary>
		[HttpGet, Route("{choiceGuid:guid}/parents")]
		Task<List<DisplayableObjectIdentifier>> GetAvailableParentsListAsync(int workspaceID, Guid choiceGuid);
		
		/// <summary>
		/// Returns colors as name and ID pairs for this workspace.
		/// </summary>
		[HttpGet, Route("colors")]
		Task<List<NameIDPair>> GetColorsListAsync(int workspaceID);

		/// <summary>
		/// Reorders all choices of the field given by fieldID in the direction of sortType; the
		/// result is a mass action response.
		/// </summary>
		[HttpPut, Route("sort")]
		Task<MassActionChoiceResponse> SortAsync(int workspaceID, int fieldID, ChoiceReorderTypeEnum sortType);

		/// <summary>
		/// Both MoveAsync overloads share the PUT move route and differ only in the last argument:
		/// an end of the list here, a target choice in the next.
		/// </summary>
		[HttpPut, Route("move")]
		Task<MassActionChoiceResponse> MoveAsync(int workspaceID, int fieldID, ObjectIdentifier[] choiceObjectIdentifiers, ChoiceMoveTypeEnum moveListTo);

		/// <summary>
		/// Moves the listed choices relative to the choice given in the last argument, not to the
		/// start or end of the list.
		/// </summary>
		[HttpPut, Route("move")]
		Task<MassActionChoiceResponse> MoveAsync(int workspaceID, int fieldID, ObjectIdentifier[] choiceObjectIdentifiers, ObjectIdentifier choiceID);
	}
}
