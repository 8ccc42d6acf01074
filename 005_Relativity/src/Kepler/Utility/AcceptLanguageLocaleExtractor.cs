using System.Linq;

namespace Relativity.Kepler.Utility
{
	public class AcceptLanguageLocaleExtractor
	{
		/// <summary>
		/// This method extracts the first language in the string. Returns empty string when input is null, empty, or whitespace.
		/// For example passing the header value "en-US,en;q=0.99" would return "en-US".
		/// </summary>
		public string ExtractLanguageFromHeader(string languageHeader)
		{
			// Null input keeps null here and becomes an empty string at the return below.
			if (!string.IsNullOrWhiteSpace(languageHeader))
			{
				var languages = languageHeader.Split(',');
				if (languages.Any())
				{
					languageHeader = languages.First();
					// Drops any quality suffix after ';', so "en;q=0.8" yields "en".
					var effortTokenIndex = languageHeader.Split(';');
					if (effortTokenIndex.Any())
					{
						languageHeader = effortTokenIndex.First().Trim();
					}
				}
			}

			return (languageHeader ?? string.Empty).Trim();
		}
	}
}
