namespace Relativity.Transfer
{
	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Linq;
	using System.Net;

	/// <summary>
	/// Provides domain name system resolution and comparison services.
	/// </summary>
	public class DnsService : IDnsService
	{
		private readonly ConcurrentDictionary<string, List<string>> dnsIpHostEntryLookup = new ConcurrentDictionary<string, List<string>>();

		/// <summary>
		/// Gets an aliases lookup for the given host name.
		/// </summary>
		/// <param name="hostName">The host name to look for.</param>
		/// <returns>List of aliases found for given host. If aliases do not resolve or failed an empty collection is returned.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="hostName"/> is <c>null</c> or empty.</exception>
		/// <remarks>Caches results so network resolution is only done once per host.</remarks>
		public IList<string> GetAliases(string hostName)
		{
			if (string.IsNullOrEmpty(hostName))
			{
				throw new ArgumentNullException("hostName");
			}

			// The upper-invariant key makes host names that differ only in case share one cache
			// entry.
			string lookupKey = hostName.ToUpperInvariant();
			List<string> aliases;
			try
			{
				// Check and add are not atomic. Concurrent first calls may both resolve; TryAdd
				// keeps the first list, and the others return their own.
				if (!this.dnsIpHostEntryLookup.TryGetValue(lookupKey, out aliases))
				{
					IPHostEntry hostEntry = Dns.GetHostByName(hostName);
					if (hostEntry.Aliases != null && hostEntry.Aliases.Length > 0)
					{
						aliases = new List<string>(hostEntry.Aliases);
					}
					else
					{
						aliases = new List<string>();
					}

					this.dnsIpHostEntryLookup.TryAdd(lookupKey, aliases);
				}
			}
			catch (Exception)
			{
				// A failed lookup is cached as empty, so this instance never retries that host.
				aliases = new List<string>();
				this.dnsIpHostEntryLookup.TryAdd(lookupKey, aliases);
			}

			return aliases;
		}

		/// <summary>
		/// Determines whether the <paramref name="serverPath"/> is a base of <paramref name="path"/> by checking host aliases as well.
		/// </summary>
		/// <param name="serverPath">The server path.</param>
		/// <param name="path">The path being compared to the <paramref name="serverPath"/>.</param>
		/// <returns><c>true</c> if server path is a base of the specified path; otherwise, <c>false</c>.</returns>
		public bool IsBaseOf(Uri serverPath, Uri path)
		{
			List<Uri> leftPaths = this.CreateUriPaths(serverPath);
			List<Uri> rightPaths = this.CreateUriPaths(path);

			foreach (Uri left in leftPaths)
			{
				foreach (Uri right in rightPaths)
				{
					// Any pairing counts: the original or an alias on either side, matched exactly
					// or as a base.
					if (left.Equals(right) || left.IsBaseOf(right))
					{
						return true;
					}
				}
			}

			return false;
		}

		private List<Uri> CreateUriPaths(Uri path)
		{
			IList<string> aliases = this.GetAliases(path.Host);
			// The original URI always stays first and keeps its own scheme.
			var uris = new List<Uri> { path };
			if (aliases.Count > 0)
			{
				string pathComponents = path.GetComponents(UriComponents.Path, UriFormat.Unescaped);
				uris.AddRange(aliases.Where(alias => string.Compare(alias, path.Host, StringComparison.OrdinalIgnoreCase) != 0)
				      .Select(alias => new UriBuilder { Host = alias, Path = pathComponents, Scheme = "file" })
				      .Select(builder => builder.Uri));
			}

			return uris;
		}
	}
}
