using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// Created choice with its parent, so a mass-created hierarchy can be rebuilt.
	/// </summary>
	public class MassCreatedChoice : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the parent information
		/// </summary>
		public DisplayableObjectIdentifier ParentChoice { get; set; }
	}
}
