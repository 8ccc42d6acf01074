namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// A helper to work with URLs.
	/// </summary>
	internal static class UrlHelper
	{
		/// <summary>
		/// Combines a URL and a string into new absolute URL.
		/// </summary>
		/// <param name="url">The URL.</param>
		/// <param name="value">The value to attach.</param>
		/// <returns>An absolute URL constructed from the source URL and 'value'. Result doesn't have the trailing slash.</returns>
		/// <exception cref="ArgumentNullException">url or value is a null or empty string.</exception>
		/// <exception cref="UriFormatException">Invalid URI: The URI is empty.</exception>
		public static Uri Combine(Uri url, string value)
		{
			if (url == null)
			{
				throw new ArgumentNullException(nameof(url));
			}

			if (string.IsNullOrEmpty(value))
			{
				throw new ArgumentNullException(nameof(value));
			}

			return new Uri(new Uri(url.ToString().TrimEnd('/') + "/"), new Uri(value, UriKind.Relative));
		}
	}
}
