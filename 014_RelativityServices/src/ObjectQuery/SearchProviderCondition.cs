/*
 * Pairs a search provider's artifact id with its input text.
 */
namespace Relativity.Services.ObjectQuery
{
	public class SearchProviderCondition
	{
		public int SearchProviderArtifactId { get; set; }
		public string Input { get; set; }
	}
}
