using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Multiple Object Type field.
	/// </summary>
	public class MultipleObjectFieldRequest : BaseFieldRequest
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
		/// Gets or Sets a value indicating how to overlay display object picker in Relativity
		/// OnFocus or OnPopulated etc...
		/// </summary>
		public OverlayBehavior OverlayBehavior { get; set; }

		/// <summary>
		/// Gets or sets the view to use when displaying a pop-up picker view in Relativity for a given Field object type
		/// in relativity
		/// </summary>
		public Securable<ObjectTypeIdentifier> PopupPickerView { get; set; }
	}
}
