namespace Relativity.Services.Search
{
    /// <summary>
    /// Markup entry whose Id pairs with a provider's MarkupId or BasicSearchMarkupId.
    /// </summary>
    public class SearchProviderMarkup
    {
        /// <summary>
        /// The markup identifier.
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// The markup contents.
        /// </summary>
        public string Markup { get; set; }

    }
}
