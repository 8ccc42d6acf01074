using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Request to create or update one choice. Color is a plain int here, while ChoiceResponse
	/// returns it as a NameIDPair, so the two do not map directly. A null Parent leaves the choice
	/// with no parent.
	/// </summary>
	public class ChoiceRequest
	{
		/// <summary>
		/// Gets or sets the Field of the choice
		/// </summary>
		public ObjectIdentifier Field { get; set; }

		/// <summary>
		/// Gets or sets the Name of the choice
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the Color of the choice.
		/// </summary>
		public int Color { get; set; }

		/// <summary>
		/// Defines a list of specific Relativity Applications this field is attached to in Relativity
		/// </summary>
		public List<ObjectIdentifier> RelativityApplications { get; set; }

		/// <summary>
		/// Represents the keywords associated with this field's ORM Object Type definition
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Represents the notes associated with this field's ORM Object Type definition
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets or sets the Parent of the choice
		/// </summary>
		public ObjectIdentifier Parent { get; set; }

		/// <summary>
		/// Gets or sets the Order of the choice
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets the KeyboardShortcut of the choice
		/// </summary>
		public KeyboardShortcutCombination KeyboardShortcut { get; set; }
	}
}
