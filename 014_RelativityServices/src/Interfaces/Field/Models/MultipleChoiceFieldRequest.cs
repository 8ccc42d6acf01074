namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// Multiple Choice Type field.
	/// </summary>
	public class MultipleChoiceFieldRequest : BaseFieldRequest
	{
		/// <summary>
		/// Gets or sets a value indicating whether this field has unicode enabled or not
		/// </summary>
		public bool HasUnicode { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field can be filtered upon in a given field tree object Relativity
		/// </summary>
		public bool AvailableInFieldTree { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this field is able to associate to other Objects in Relativity. E.g this field
		/// Is an object and is being used to link two parts of this field's object to another object in the system.
		/// </summary>
		public bool OpenToAssociations { get; set; }

		/// <summary>
		/// Gets or Sets a value indicating how to overlay display object picker in Relativity
		/// OnFocus or OnPopulated etc...
		/// </summary>
		public OverlayBehavior OverlayBehavior { get; set; }

		/// <summary>
		/// Gets or Sets a value indicating whether Autoadd choice for this field instance
		/// </summary>
		public bool AutoAddChoices { get; set; }

		/// <summary>
		/// Gets or sets a value indicating wrapping of the field object type in Relativity
		/// </summary>
		public bool Wrapping { get; set; }
	}
}
