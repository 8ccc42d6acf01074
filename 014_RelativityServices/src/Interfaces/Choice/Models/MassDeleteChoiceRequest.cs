using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Choice.Models
{
	/// <summary>
	/// The list is read-only, so callers supply the complete set of IDs to delete up front.
	/// </summary>
	public class MassDeleteChoiceRequest
	{
		/// <summary>
		/// Gets or sets the list of Choice IDs
		/// </summary>
		public IReadOnlyList<ObjectIdentifier> ChoiceIDs { get; set; }
	}
}
