using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.ResourceServer.Models
{
	/// <summary>
	/// This DTO is required for Resources installation.
	/// </summary>
	public class EnableableObjectIdentifier : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Contextual flag to indicate if the operation is enabled or disabled.
		/// </summary>
		public bool Enabled { get; set; }
	}
}
