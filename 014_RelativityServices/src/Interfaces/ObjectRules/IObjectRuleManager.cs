using Relativity.Kepler.Services;
using Relativity.Services.Interfaces.ObjectRules.Models;
using Relativity.Services.Interfaces.Shared.Models;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Relativity.Services.Interfaces.ObjectRules
{
	[WebService("Object Rule Manager")]
	[ServiceAudience(Audience.Private)]
	[RoutePrefix("workspace/{workspaceID:int}")]
    public interface IObjectRuleManager : System.IDisposable
	{
		/// <summary>
		/// Delete an object rule
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectRuleID">The artifact ID of the object rule.</param>
		[HttpDelete]
		[Route("objectrules/{objectRuleID:int}")]
		Task DeleteAsync(int workspaceID, int objectRuleID);

		/// <summary>
		/// Delete one or more object rules
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectRules">The artifact IDs of the object rules.</param>
		[HttpPost]
		[Route("objectrules/mass-delete")]
		Task MassDeleteAsync(int workspaceID, List<ObjectIdentifier> objectRules);

		/// <summary>
		/// <para>Retrieves the properties of an object rule by its artifact ID.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectRuleID">The artifact ID of the object rule.</param>
		/// <returns>The object rule with the supplied artifact ID.</returns>
		[HttpGet]
		[Route("objectrules/{objectRuleID:int}")]
		Task<ObjectRuleResponse> ReadAsync(int workspaceID, int objectRuleID);

		/// <summary>
		/// <para>Retrieves object rule information about the specified object rule by its artifact ID.</para>
		/// </summary>
		/// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
		/// <param name="objectRuleID">The artifact ID of the object rule.</param>
		/// <param name="includeMetadata">If true, the response includes the rule's metadata.</param>
		/// <param name="includeActions">If true, the response includes the rule's actions.</param>
		/// <returns>The object rule with the supplied artifact ID.</returns>
		[HttpGet]
		[Route("objectrules/{objectRuleID:int}/{includeMetadata:bool}/{includeActions:bool}")]
		Task<ObjectRuleResponse> ReadAsync(int workspaceID, int objectRuleID, bool includeMetadata, bool includeActions);

        /// <summary>
        /// Get list of associated objects available for association based on object type
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID of the object type to find available objects for.</param>
        [HttpGet]
        [Route("objectrules/availableassociatedobjects/{objectTypeID:int}")]
        Task<List<SubListObjectIdentifier>> GetAvailableAssociatedObjectsAsync(int workspaceID, int objectTypeID);

        /// <summary>
        /// Get list of associated objects available for association based on selected views.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier(with additional properties) of the object type to find available objects for.</param>
        [HttpPost]
        [Route("objectrules/availableassociatedobjects")]
        Task<List<SubListObjectIdentifier>> GetAvailableAssociatedObjectsAsync(int workspaceID, ObjectTypeIdentifier objectTypeID);

        /// <summary>
        /// Get list of available single choice fields for selected object type.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier of the object type to find available single choice fields for.</param>
        [HttpGet]
        [Route("objectrules/availablesinglechoicefields/{objectTypeID:int}")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableSingleChoiceFieldsAsync(int workspaceID, int objectTypeID);

        /// <summary>
        /// Get list of available choice fields for selected object type.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier of the object type to find available choice fields for.</param>
        [HttpGet]
        [Route("objectrules/availablechoicefields/{objectTypeID:int}")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableChoiceFieldsAsync(int workspaceID, int objectTypeID);

        /// <summary>
        /// Get list of available single choice fields for selected object type.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier(with additional properties) of the object type to find available single choice fields for.</param>
        [HttpPost]
        [Route("objectrules/availablesinglechoicefields")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableSingleChoiceFieldsAsync(int workspaceID, ObjectTypeIdentifier objectTypeID);

        /// <summary>
        /// Get list of available choice fields for selected object type.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier(with additional properties) of the object type to find available choice fields for.</param>
        [HttpPost]
        [Route("objectrules/availablechoicefields")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableChoiceFieldsAsync(int workspaceID, ObjectTypeIdentifier objectTypeID);

        /// <summary>
        /// Retrieve all available choices for a field.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="fieldID">The artifact ID of the field to get choices for.</param>
        [HttpGet]
        [Route("objectrules/availablechoices/{fieldID:int}")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableChoicesAsync(int workspaceID, int fieldID);

        /// <summary>
        /// Get list of available layouts for selected object type.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier of the object type to find available layouts for.</param>
        [HttpGet]
        [Route("objectrules/availablelayouts/{objectTypeID:int}")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableLayoutsAsync(int workspaceID, int objectTypeID);

        /// <summary>
        /// Get list of available layouts for selected object types
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectTypeID">The Artifact Type ID identifier(with additional properties) of the object type to find available layouts for.</param>
        [HttpPost]
        [Route("objectrules/availablelayouts")]
        Task<List<DisplayableObjectIdentifier>> GetAvailableLayoutsAsync(int workspaceID, ObjectTypeIdentifier objectTypeID);

        /// <summary>
        /// Create a choice behavior rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("choicebehaviorobjectrules")]
        Task<int> CreateChoiceBehaviorAsync(int workspaceID, ChoiceBehaviorRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing choice behavior rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("choicebehaviorobjectrules/{objectRuleID:int}")]
        Task UpdateChoiceBehaviorAsync(int workspaceID, int objectRuleID, ChoiceBehaviorRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing choice behavior rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("choicebehaviorobjectrules/{objectRuleID:int}")]
        Task UpdateChoiceBehaviorAsync(int workspaceID, int objectRuleID, ChoiceBehaviorRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a custom single object add link visibility rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("customsingleobjectaddlinkvisibilityobjectrules")]
        Task<int> CreateCustomSingleObjectAddLinkVisibilityAsync(int workspaceID, CustomSingleObjectAddLinkVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing custom single object add link visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("customsingleobjectaddlinkvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateCustomSingleObjectAddLinkVisibilityAsync(int workspaceID, int objectRuleID, CustomSingleObjectAddLinkVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing custom single object add link visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("customsingleobjectaddlinkvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateCustomSingleObjectAddLinkVisibilityAsync(int workspaceID, int objectRuleID, CustomSingleObjectAddLinkVisibilityRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a default layout rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("defaultlayoutobjectrules")]
        Task<int> CreateDefaultLayoutAsync(int workspaceID, DefaultLayoutRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing default layout rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("defaultlayoutobjectrules/{objectRuleID:int}")]
        Task UpdateDefaultLayoutAsync(int workspaceID, int objectRuleID, DefaultLayoutRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing default layout rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("defaultlayoutobjectrules/{objectRuleID:int}")]
        Task UpdateDefaultLayoutAsync(int workspaceID, int objectRuleID, DefaultLayoutRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a default layout on new rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("defaultlayoutonnewobjectrules")]
        Task<int> CreateDefaultLayoutOnNewAsync(int workspaceID, DefaultLayoutOnNewRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing default layout on new rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("defaultlayoutonnewobjectrules/{objectRuleID:int}")]
        Task UpdateDefaultLayoutOnNewAsync(int workspaceID, int objectRuleID, DefaultLayoutOnNewRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing default layout on new rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("defaultlayoutonnewobjectrules/{objectRuleID:int}")]
        Task UpdateDefaultLayoutOnNewAsync(int workspaceID, int objectRuleID, DefaultLayoutOnNewRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a global button visibility rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("globalbuttonvisibilityobjectrules")]
        Task<int> CreateGlobalButtonVisibilityAsync(int workspaceID, GlobalButtonVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing global button visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("globalbuttonvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateGlobalButtonVisibilityAsync(int workspaceID, int objectRuleID, GlobalButtonVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing global button visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("globalbuttonvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateGlobalButtonVisibilityAsync(int workspaceID, int objectRuleID, GlobalButtonVisibilityRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a mass action visibility rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("massactionvisibilityobjectrules")]
        Task<int> CreateMassActionVisibilityAsync(int workspaceID, MassActionVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing mass action visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("massactionvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateMassActionVisibilityAsync(int workspaceID, int objectRuleID, MassActionVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing mass action visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("massactionvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateMassActionVisibilityAsync(int workspaceID, int objectRuleID, MassActionVisibilityRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a new button override rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("newbuttonoverrideobjectrules")]
        Task<int> CreateNewButtonOverrideAsync(int workspaceID, NewButtonOverrideRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing new button override rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("newbuttonoverrideobjectrules/{objectRuleID:int}")]
        Task UpdateNewButtonOverrideAsync(int workspaceID, int objectRuleID, NewButtonOverrideRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing new button override rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("newbuttonoverrideobjectrules/{objectRuleID:int}")]
        Task UpdateNewButtonOverrideAsync(int workspaceID, int objectRuleID, NewButtonOverrideRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create an override edit link rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("overrideeditlinkobjectrules")]
        Task<int> CreateOverrideEditLinkAsync(int workspaceID, OverrideEditLinkRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing override edit link rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("overrideeditlinkobjectrules/{objectRuleID:int}")]
        Task UpdateOverrideEditLinkAsync(int workspaceID, int objectRuleID, OverrideEditLinkRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing override edit link rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("overrideeditlinkobjectrules/{objectRuleID:int}")]
        Task UpdateOverrideEditLinkAsync(int workspaceID, int objectRuleID, OverrideEditLinkRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create an override view link rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("overrideviewlinkobjectrules")]
        Task<int> CreateOverrideViewLinkAsync(int workspaceID, OverrideViewLinkRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing override view link rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("overrideviewlinkobjectrules/{objectRuleID:int}")]
        Task UpdateOverrideViewLinkAsync(int workspaceID, int objectRuleID, OverrideViewLinkRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing override view link rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("overrideviewlinkobjectrules/{objectRuleID:int}")]
        Task UpdateOverrideViewLinkAsync(int workspaceID, int objectRuleID, OverrideViewLinkRuleRequest objectRuleRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Create a sublist button visibility rule.
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleRequest">Contains the initial settings for the rule being created.</param>
        [HttpPost]
        [Route("sublistbuttonvisibilityobjectrules")]
        Task<int> CreateSubListButtonVisibilityAsync(int workspaceID, SubListButtonVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing sublist button visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        [HttpPut]
        [Route("sublistbuttonvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateSubListButtonVisibilityAsync(int workspaceID, int objectRuleID, SubListButtonVisibilityRuleRequest objectRuleRequest);

        /// <summary>
        /// Update an existing sublist button visibility rule. 
        /// </summary>
        /// <param name="workspaceID">Workspace artifact ID used to identify the destination workspace.</param>
        /// <param name="objectRuleID">The artifact ID of the object rule.</param>
        /// <param name="objectRuleRequest">The request object used to create/modify the object rule.</param>
        /// <param name="lastModifiedOn">When the object rule was last modified prior to this update.</param>
        [HttpPut]
        [Route("sublistbuttonvisibilityobjectrules/{objectRuleID:int}")]
        Task UpdateSubListButtonVisibilityAsync(int workspaceID, int objectRuleID, SubListButtonVisibilityRuleRequest objectRuleRequest, DateTime lastModifiedOn);
    }
}
