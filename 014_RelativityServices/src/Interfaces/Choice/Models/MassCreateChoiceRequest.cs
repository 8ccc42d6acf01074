using System.Collections.Generic;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Choices holds the tree to create, and ChoiceTemplateData applies one shared set of values to
	/// every node in it.
	/// </summary>
	public class MassCreateChoiceRequest
	{
		/// <summary>
		/// Gets or sets the Choices to be added
		/// </summary>
		public List<MassCreateChoiceStructure> Choices { get; set; }

		/// <summary>
		/// Gets or sets the data shared by all Choices to be added
		/// </summary>
		public MassCreateChoiceModel ChoiceTemplateData { get; set; }
	}
}
