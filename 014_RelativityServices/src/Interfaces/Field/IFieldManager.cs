namespace Relativity.Services.Interfaces.Field
{
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using Relativity.Kepler.Services;
    using Relativity.Services.Interfaces.Field.Models;
    using Relativity.Services.Interfaces.Shared;
    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Provides methods to modify fields.
    /// </summary>
    [WebService("Field Service")]
    [ServiceAudience(Audience.Public)]
    [RoutePrefix("workspace/{workspaceID:int}")]
    public interface IFieldManager : System.IDisposable
    {
        /// <summary>
        /// Retrieves details about the specified field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <returns>The field details.</returns>
        [HttpGet]
        [Route("fields/{fieldID:int}")]
        Task<FieldResponse> ReadAsync(int workspaceID, int fieldID);

        /// <summary>
        /// Retrieves details about the specified field, including metadata and available actions.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="includeMetadata">Indicates whether to include field metadata in the returned result.</param>
        /// <param name="includeActions">Indicates whether to include available actions in the returned result.</param>
        /// <returns>The field details, metadata, and actions, as requested.</returns>
        [HttpGet]
        [Route("fields/{fieldID:int}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<FieldResponse> ReadAsync(int workspaceID, int fieldID, bool includeMetadata, bool includeActions);

        /// <summary>
        /// Deletes fields by field ID.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        [HttpDelete]
        [Route("fields/{fieldID:int}")]
        Task DeleteAsync(int workspaceID, int fieldID);

        /// <summary>
        /// Creates a Date field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("datefields")]
        Task<int> CreateDateFieldAsync(int workspaceID, DateFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified Date field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("datefields/{fieldID:int}")]
        Task UpdateDateFieldAsync(int workspaceID, int fieldID, DateFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified Date field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("datefields/{fieldID:int}")]
        Task UpdateDateFieldAsync(int workspaceID, int fieldID, DateFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a fixed-length field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("fixedlengthfields")]
        Task<int> CreateFixedLengthFieldAsync(int workspaceID, FixedLengthFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified fixed-length field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("fixedlengthfields/{fieldID:int}")]
        Task UpdateFixedLengthFieldAsync(int workspaceID, int fieldID, FixedLengthFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified fixed-length field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("fixedlengthfields/{fieldID:int}")]
        Task UpdateFixedLengthFieldAsync(int workspaceID, int fieldID, FixedLengthFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a User field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters when creating a user field.</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("userfields")]
        Task<int> CreateUserFieldAsync(int workspaceID, UserFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified User field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("userfields/{fieldID:int}")]
        Task UpdateUserFieldAsync(int workspaceID, int fieldID, UserFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified User field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("userfields/{fieldID:int}")]
        Task UpdateUserFieldAsync(int workspaceID, int fieldID, UserFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a Yes/No field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("yesnofields")]
        Task<int> CreateYesNoFieldAsync(int workspaceID, YesNoFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified Yes/No field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("yesnofields/{fieldID:int}")]
        Task UpdateYesNoFieldAsync(int workspaceID, int fieldID, YesNoFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified Yes/No field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("yesnofields/{fieldID:int}")]
        Task UpdateYesNoFieldAsync(int workspaceID, int fieldID, YesNoFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a long text field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("longtextfields")]
        Task<int> CreateLongTextFieldAsync(int workspaceID, LongTextFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified long text field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("longtextfields/{fieldID:int}")]
        Task UpdateLongTextFieldAsync(int workspaceID, int fieldID, LongTextFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified long text field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("longtextfields/{fieldID:int}")]
        Task UpdateLongTextFieldAsync(int workspaceID, int fieldID, LongTextFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a file field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("filefields")]
        Task<int> CreateFileFieldAsync(int workspaceID, FileFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified file field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("filefields/{fieldID:int}")]
        Task UpdateFileFieldAsync(int workspaceID, int fieldID, FileFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified file field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("filefields/{fieldID:int}")]
        Task UpdateFileFieldAsync(int workspaceID, int fieldID, FileFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a whole number field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("wholenumberfields")]
        Task<int> CreateWholeNumberFieldAsync(int workspaceID, WholeNumberFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified whole number field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("wholenumberfields/{fieldID:int}")]
        Task UpdateWholeNumberFieldAsync(int workspaceID, int fieldID, WholeNumberFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified whole number field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("wholenumberfields/{fieldID:int}")]
        Task UpdateWholeNumberFieldAsync(int workspaceID, int fieldID, WholeNumberFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a decimal field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("decimalfields")]
        Task<int> CreateDecimalFieldAsync(int workspaceID, DecimalFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified decimal field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("decimalfields/{fieldID:int}")]
        Task UpdateDecimalFieldAsync(int workspaceID, int fieldID, DecimalFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified decimal field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("decimalfields/{fieldID:int}")]
        Task UpdateDecimalFieldAsync(int workspaceID, int fieldID, DecimalFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a currency field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("currencyfields")]
        Task<int> CreateCurrencyFieldAsync(int workspaceID, CurrencyFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified currency field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("currencyfields/{fieldID:int}")]
        Task UpdateCurrencyFieldAsync(int workspaceID, int fieldID, CurrencyFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified currency field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("currencyfields/{fieldID:int}")]
        Task UpdateCurrencyFieldAsync(int workspaceID, int fieldID, CurrencyFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a single choice field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("singlechoicefields")]
        Task<int> CreateSingleChoiceFieldAsync(int workspaceID, SingleChoiceFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified single choice field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("singlechoicefields/{fieldID:int}")]
        Task UpdateSingleChoiceFieldAsync(int workspaceID, int fieldID, SingleChoiceFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified single choice field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("singlechoicefields/{fieldID:int}")]
        Task UpdateSingleChoiceFieldAsync(int workspaceID, int fieldID, SingleChoiceFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a multiple choice field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("multiplechoicefields")]
        Task<int> CreateMultipleChoiceFieldAsync(int workspaceID, MultipleChoiceFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified multiple choice field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("multiplechoicefields/{fieldID:int}")]
        Task UpdateMultipleChoiceFieldAsync(int workspaceID, int fieldID, MultipleChoiceFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified multiple choice field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("multiplechoicefields/{fieldID:int}")]
        Task UpdateMultipleChoiceFieldAsync(int workspaceID, int fieldID, MultipleChoiceFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a single object filed.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("singleobjectfields")]
        Task<int> CreateSingleObjectFieldAsync(int workspaceID, SingleObjectFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified single object field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("singleobjectfields/{fieldID:int}")]
        Task UpdateSingleObjectFieldAsync(int workspaceID, int fieldID, SingleObjectFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified single object field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("singleobjectfields/{fieldID:int}")]
        Task UpdateSingleObjectFieldAsync(int workspaceID, int fieldID, SingleObjectFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Creates a multi object field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldRequest">The field parameters</param>
        /// <returns>The artifact ID of the created object.</returns>
        [HttpPost]
        [Route("multipleobjectfields")]
        Task<int> CreateMultipleObjectFieldAsync(int workspaceID, MultipleObjectFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified multi object field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        [HttpPut]
        [Route("multipleobjectfields/{fieldID:int}")]
        Task UpdateMultipleObjectFieldAsync(int workspaceID, int fieldID, MultipleObjectFieldRequest fieldRequest);

        /// <summary>
        /// Updates the specified multi object field.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="fieldID">The unique identifier of the field.</param>
        /// <param name="fieldRequest">The field parameters.</param>
        /// <param name="lastModifiedOn">The time this field was last modified.</param>
        [HttpPut]
        [Route("multipleobjectfields/{fieldID:int}")]
        Task UpdateMultipleObjectFieldAsync(int workspaceID, int fieldID, MultipleObjectFieldRequest fieldRequest, System.DateTime lastModifiedOn);

        /// <summary>
        /// Gets a list of objects available within this workspace for use in AssociativeFields.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <returns>A list of ObjectIdentifiers.</returns>
        [HttpPost]
        [Route("associativefields/availableobjecttypes")]
        Task<List<ObjectTypeIdentifier>> GetAvailableObjectTypesAsync(int workspaceID);

        /// <summary>
        /// Gets a list of objects available within this workspace for use in SingleAssociativeFields.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="objectType">The existing ObjectType acting as the parent object.</param>
        /// <returns>A list of ObjectIdentifiers.</returns>
        [HttpPost]
        [Route("associativefields/availablesingleassociativeobjecttypes")]
        Task<List<ObjectTypeIdentifier>> GetAvailableSingleAssociativeObjectTypesAsync(int workspaceID, ObjectTypeIdentifier objectType);

        /// <summary>
        /// Gets a list of objects available within this workspace for use in MultiAssociativeFields.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="objectType">The existing ObjectType acting as the parent object.</param>
        /// <returns>A list of ObjectIdentifiers.</returns>
        [HttpPost]
        [Route("associativefields/availablemultiassociativeobjecttypes")]
        Task<List<ObjectTypeIdentifier>> GetAvailableMultiAssociativeObjectTypesAsync(int workspaceID, ObjectTypeIdentifier objectType);

        /// <summary>
        /// Gets a list of fields available for PropagateToFields within this workspace.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <returns>A list of DisplayableObjectIdentifiers.</returns>
        [HttpPost]
        [Route("associativefields/availablepropagatetofields")]
        Task<List<DisplayableObjectIdentifier>> GetAvailablePropagateToFieldsAsync(int workspaceID);

        /// <summary>
        /// Gets a list of array keys to use in the PropagateToFields.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <returns>A list of keys.</returns>
        [HttpGet]
        [Route("associativefields/keys")]
        Task<List<string>> GetValidKeys(int workspaceID);

        /// <summary>
        /// Gets a list of views available for Associative fields.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <param name="objectType">The existing ObjectType acting as the parent object.</param>
        /// <returns>A list of Secureable Displayable Object Identifiers.</returns>
        [HttpPost]
        [Route("associativefields/availableobjecttypeviews")]
        Task<List<Securable<DisplayableObjectIdentifier>>> GetAvailableObjectTypeViewsAsync(int workspaceID, ObjectTypeIdentifier objectType);

        /// <summary>
        /// Gets a list of keyboard shortcuts available for Associative fields.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <returns>A list of keyboard shortcuts.</returns>
        [HttpPost]
        [Route("associativefields/availablekeyboardshortcuts")]
        Task<List<KeyboardShortcut>> GetAvailableKeyboardShortcutsAsync(int workspaceID);

        /// <summary>
        /// Gets a list of RelationalFieldOrders.
        /// </summary>
        /// <param name="workspaceID">The unique identifier of the workspace associated with the field.</param>
        /// <returns>A list of RelationalFieldOrders which contain an ObjectIdentifier, description, and orderType.</returns>
        [HttpGet]
        [Route("associativefields/availablerelationalorder")]
        Task<List<RelationalFieldOrder>> GetRelationalOrderAsync(int workspaceID);
    }
}
