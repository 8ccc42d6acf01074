namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Provides more structure beyond the extension for the first query phase if using any "free-text" search engines (dt Search, Analytics, etc).
	/// </summary>
	public class SearchProviderCondition
	{
		/// <summary>
		/// Gets or sets the reference to the search index to be used by the search provider along with the input.
		/// </summary>
		public SearchIndexRef SearchIndex { get; set; }

		/// <summary>
		/// Gets or sets the input being provided to the search provider pertaining to the search index.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1720", MessageId = "input", Justification = "The Relativity API already exposes the Input property in a public way.")]
		public string Input { get; set; }
	}
}
