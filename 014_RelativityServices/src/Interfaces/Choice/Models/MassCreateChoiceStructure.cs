using System.Collections.Generic;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Recursive node: each choice may list Children of the same type, so a single request can
	/// describe a nested hierarchy.
	/// </summary>
	public class MassCreateChoiceStructure
	{
		/// <summary>
		/// Gets or sets the Name of the choice
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the Children to the choice
		/// </summary>
		public List<MassCreateChoiceStructure> Children { get; set; }
	}
}
