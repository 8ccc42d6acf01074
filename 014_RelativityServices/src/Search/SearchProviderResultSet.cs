namespace Relativity.Services.Search
{
	using System.Collections.Generic;

	/// <summary>
	/// Provider listing with a success flag; Message carries the outcome text whether the call
	/// succeeded or failed.
	/// </summary>
	public class SearchProviderResultSet
	{
		/// <summary>
		/// Indicates if the method executed successfully, or not.
		/// </summary>
		public bool Success { get; set; }

		/// <summary>
		/// A message associated with success or failure of the method.
		/// </summary>
		public string Message { get; set; }

		/// <summary>
		/// A collection of valid search providers.
		/// </summary>
		public List<SearchProvider> SearchProviders { get; set; }

		/// <summary>
		/// A collection of markup contents for bootstrapping the views.
		/// </summary>
		public List<SearchProviderMarkup> MarkupCollection { get; set; }
	}
}
