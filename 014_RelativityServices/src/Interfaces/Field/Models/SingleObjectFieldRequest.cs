using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Single Object Type field.
	/// </summary>
	public class SingleObjectFieldRequest : BaseFieldRequest
	{
		/// <summary>
		/// Gets or sets the Object type information for the associative object their this field resides
		/// </summary>
		public ObjectTypeIdentifier AssociativeObjectType { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field can be filtered upon in a given field tree object Relativity
		/// </summary>
		public bool AvailableInFieldTree { get; set; }

		/// <summary>
		/// Gets or sets the View to use when filtering on this field in a given Relativity Object Type 
		/// </summary>
		public Securable<ObjectTypeIdentifier> FieldTreeView { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is able to associate to other Objects in Relativity. E.g this field
		/// Is an object and is being used to link two parts of this field's object to another object in the system.
		/// </summary>
		public bool OpenToAssociations { get; set; }

		/// <summary>
		/// Gets or sets the view to use when displaying a pop-up picker view in Relativity for a given Field object type
		/// in relativity
		/// </summary>
		public Securable<ObjectTypeIdentifier> PopupPickerView { get; set; }

		/// <summary>
		/// Gets or sets a value indicating wrapping of the field object type in Relativity
		/// </summary>
		public bool Wrapping { get; set; }
	}
}
