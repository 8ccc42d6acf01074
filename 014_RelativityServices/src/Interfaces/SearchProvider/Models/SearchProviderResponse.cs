namespace Relativity.Services.Interfaces.SearchProvider.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// A SearchProvider as read back; Meta and Actions are filled when asked for.
	/// </summary>
	public class SearchProviderResponse
	{
		public int ArtifactID { get; set; }

		public string Name { get; set; }

		public Meta Meta { get; set; }

		public List<Action> Actions { get; set; }
	}
}
