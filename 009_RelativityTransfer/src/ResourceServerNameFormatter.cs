using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Provides methods for formatting Aspera resource server names.
	/// </summary>
	public static class ResourceServerNameFormatter
	{
		/// <summary>
		/// Gets the cloud fileshare drive number from the Aspera resource server name.
		/// </summary>
		/// <param name="name">The Aspera resource server name.</param>
		/// <returns>
		/// The fileshare drive number.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">The resource server name cannot be null or empty.</exception>
		/// <exception cref="System.ArgumentException">The resource server name does not align with a cloud pattern.</exception>
		public static int GetCloudFileShareNumber(string name)
		{
			// Null and empty names both throw ArgumentNullException before any pattern is tried.
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			MatchCollection matches = GetCloudRegexMatches(name);
			// Null means no configured pattern matched the name exactly once with at least one
			// capture group.
			if (matches == null)
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, CoreStrings.FileShareNumberNotFoundExceptionMessage, name));
			}

			try
			{
				string fileShareNumber = matches[0].Groups[1].Value;
				// An empty first group is read as share number 1. A value too large for Int32
				// throws inside Convert and is rethrown below as ArgumentException.
				return string.IsNullOrEmpty(fileShareNumber) ? 1 : Convert.ToInt32(fileShareNumber);
			}
			catch (Exception exception)
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, CoreStrings.FileShareNumberNotFoundExceptionMessage, name), exception);
			}
		}

		/// <summary>
		/// Gets the cloud tenant id from the Aspera resource server name.
		/// </summary>
		/// <param name="name">The resource server name.</param>
		/// <returns>
		/// The cloud tenant id.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">The resource server name cannot be null or empty.</exception>
		/// <exception cref="System.ArgumentException">The resource server name does not align with a cloud pattern.</exception>
		public static string GetCloudTenantId(string name)
		{
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			MatchCollection matches = GetCloudRegexMatches(name);
			if (matches == null)
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, CoreStrings.TenantIdNotFoundExceptionMessage, name));
			}

			try
			{
				// Group 2 may not exist when the pattern has only one group; the Groups indexer
				// then gives an empty value instead of throwing, so an empty tenant id can be
				// returned.
				return matches[0].Groups[2].Value;
			}
			catch (Exception exception)
			{
				throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, CoreStrings.TenantIdNotFoundExceptionMessage, name), exception);
			}
		}

		private static MatchCollection GetCloudRegexMatches(string name)
		{
			// Patterns are tried in their configured order and the first acceptable match wins; a
			// name matching a pattern twice is skipped for that pattern. Groups.Count includes
			// group 0, so 2 means one capture group.
			return GlobalSettings.Instance.CloudFileShareRegexPatterns.Select(
					pattern => Regex.Matches(name, pattern, RegexOptions.IgnoreCase))
				.FirstOrDefault(matches => matches.Count == 1 && matches[0].Groups.Count >= 2);
		}
	}
}
