using System;
using System.Collections.Generic;
using Relativity.Services.Field.Models;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Represents the various attributes living on ORM Field.
	/// </summary>
	public class FieldResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the identifier data for this workspace Object Type in Relativity
		/// </summary>
		public ObjectTypeIdentifier ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the source of this field.
		/// </summary>
		public FieldSource Source { get; set; }

		/// <summary>
		/// Gets or sets the Kepler based field type
		/// </summary>
		public FieldType FieldType { get; set; }

		/// <summary>
		/// Gets or sets the Object type information for the associative object their this field resides
		/// </summary>
		public ObjectTypeIdentifier AssociativeObjectType { get; set; }

		/// <summary>
		/// Gets or sets the length of this field
		/// </summary>
		public int Length { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is required to have a value in Relativity
		/// Object Type definition
		/// </summary>
		public bool IsRequired { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is indexed for full text search in Relativity globally
		/// </summary>
		public bool IncludeInTextIndex { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the data in this field is stored in Relativity as unicode
		/// </summary>
		public bool HasUnicode { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is set as the default unique identifier 
		/// in Relativity when dealing with workspace level objects instances
		/// </summary>
		public bool IsIdentifier { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is visible via DortaZo documents viewer
		/// </summary>
		public bool AvailableInViewer { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field can be filtered upon in a given field tree object Relativity
		/// </summary>
		public bool AvailableInFieldTree { get; set; }

		/// <summary>
		/// Gets or sets the View to use when filtering on this field in a given Relativity Object Type 
		/// </summary>
		public Securable<DisplayableObjectIdentifier> FieldTreeView { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is considered Html type.
		/// </summary>
		public bool AllowHtml { get; set; }

		/// <summary>
		/// Gets or sets Field Formatting attributes.
		/// </summary>
		public Formatting Formatting { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is able to associate to other Objects in Relativity. E.g this field
		/// Is an object and is being used to link two parts of this field's object to another object in the system.
		/// </summary>
		public bool OpenToAssociations { get; set; }

		/// <summary>
		/// Gets or sets the OverlayBehavior for this field Object Type instance in Relativity
		/// apps for a given Object Type in Relativity.
		/// E.g OnFocus or OnPopulated etc...
		/// </summary>
		public OverlayBehavior OverlayBehavior { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field instance is used to create data grids for a given Object Type
		/// instance in Relativity
		/// </summary>
		public bool EnableDataGrid { get; set; }

		/// <summary>
		/// Gets or sets the list of fields that this field can propagate to in Relativity
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> PropagateTo { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether indicates if the Object type is a linked instance or not
		/// </summary>
		public bool IsLinked { get; set; }

		/// <summary>
		/// Gets or sets the FilterType for this field instance in Relativity. A filter type is used to determine
		/// How this field is filtered at the server level.
		/// </summary>
		public FilterType FilterType { get; set; }

		/// <summary>
		/// Gets or sets the view to use when displaying a pop-up picker view in Relativity for a given Field object type
		/// in relativity
		/// </summary>
		public Securable<DisplayableObjectIdentifier> PopupPickerView { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field instance is allowed to be SortTallied upon when presented
		/// in Relativity
		/// </summary>
		public bool AllowSortTally { get; set; }

		/// <summary>
		/// Gets or sets a value indicating width of the field object type in Relativity
		/// </summary>
		public int? Width { get; set; }

		/// <summary>
		/// Gets or sets a value indicating wrapping of the field object type in Relativity
		/// </summary>
		public bool Wrapping { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether indicates if the Object type allowable for Grouping
		/// </summary>
		public bool AllowGroupBy { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether indicates we can pivot on this object
		/// </summary>
		public bool AllowPivot { get; set; }

		/// <summary>
		/// Gets or sets a value indicating short String to display for True value of a yes/no type
		/// </summary>
		public string DisplayValueTrue { get; set; }

		/// <summary>
		/// Gets or sets a value indicating short String to display for False value of a yes/no type
		/// </summary>
		public string DisplayValueFalse { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether indicates if the field object type is of a relational type
		/// </summary>
		public bool IsRelational { get; set; }

		/// <summary>
		/// Gets or sets a value indicating the friendly name of a given relation field object type
		/// </summary>
		public string FriendlyName { get; set; }

		/// <summary>
		/// Gets or sets a value indicating behavior of this field during single/mass-add/edit operations in Relativity
		/// </summary>
		public ImportBehavior ImportBehavior { get; set; }

		/// <summary>
		/// Gets or sets a value pane icon of the field object type
		/// </summary>
		public PaneIcon PaneIcon { get; set; }

		/// <summary>
		/// Gets or sets a value representing order of the field object type
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets a value indicating single panel configuration is selected
		/// </summary>
		public Securable<DisplayableObjectIdentifier> RelationalView { get; set; }

		/// <summary>
		/// Gets or sets a value representing the use of Ctrl for keyboard shortcut
		/// </summary>
		public bool CTRL { get; set; }

		/// <summary>
		/// Gets or sets a value representing the use of Alt for keyboard shortcut
		/// </summary>
		public bool ALT { get; set; }

		/// <summary>
		/// Gets or sets a value representing the use of Shift for keyboard shortcut
		/// </summary>
		public bool SHIFT { get; set; }

		/// <summary>
		/// Gets or sets a value representing key for keyboard shortcut
		/// </summary>
		public string Key { get; set; }

		/// <summary>
		/// Defines a list of specific Relativity Applications this field is attached to in Relativity
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> RelativityApplications { get; set; }

		/// <summary>
		/// Gets or sets a value that indicates whether allow to auto-add choices
		/// </summary>
		public bool AutoAddChoices { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was created on
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets the user that create the ORM object
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets the user that last modified the ORM object
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was last modified on
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the keywords contained in the ORM object
		/// useful in performing classification on the object
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets the notes string associated with this data
		/// Type
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets the meta details associated with this instance
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets the actions associated with this instance
		/// </summary>
		public List<Shared.Models.Action> Actions { get; set; }
	}
}
