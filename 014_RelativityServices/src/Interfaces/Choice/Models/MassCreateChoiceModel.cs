using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Values shared by every choice in a mass create. The per-choice Name and Children come from
	/// MassCreateChoiceStructure instead, so none of these fields vary between choices.
	/// </summary>
	public class MassCreateChoiceModel
	{
		/// <summary>
		/// Gets or sets the Field of the choice
		/// </summary>
		public ObjectIdentifier Field { get; set; }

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
	}
}
