namespace Relativity.Services.Interfaces.SearchProvider.Models
{
	/// <summary>
	/// A SearchProvider definition sent to create or update one.
	/// </summary>
	public class SearchProviderRequest
	{
		public string Name { get; set; }
	}
}
