namespace Relativity.Services.Search
{
    /// <summary>
    /// Describes a search provider; MarkupId and BasicSearchMarkupId are kept apart because a
    /// provider may use different markup in Basic Search.
    /// </summary>
    public class SearchProvider
    {
        /// <summary>
        /// The Artifact ID of the provider.
        /// </summary>
        public int ArtifactId { get; set; }

        /// <summary>
        /// The name of the provider.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The markup identifier for the provider.
        /// </summary>
        public string MarkupId { get; set; }
        
        /// <summary>
        /// The markup identifier for the provider in Basic Search.
        /// </summary>
        public string BasicSearchMarkupId { get; set; }
        
        /// <summary>
        /// The type of the provider.
        /// </summary>
        public string Type { get; set; }
    }
}
