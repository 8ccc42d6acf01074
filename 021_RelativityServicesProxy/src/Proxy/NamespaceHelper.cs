using System.Linq;
using System.Text.RegularExpressions;

namespace Relativity.Services.Proxy
{
	public static class NamespaceHelper
	{
		private static readonly Regex VersionSegment = new Regex(@"^[Vv]\d+(_\d+)*$");

		/// <summary>
		/// The service's namespace without its version segment (e.g. "A.B.V1.C" gives "A.B.C").
		/// </summary>
		public static string GetServiceRootNamespace(string serviceNamespace)
		{
			return string.Join(".", serviceNamespace.Split('.').Where(segment => !VersionSegment.IsMatch(segment)));
		}

		/// <summary>
		/// The version segment of the service's namespace, lower-cased as it stands in a route ("v1"), or null.
		/// </summary>
		public static string GetServiceVersion(string serviceNamespace)
		{
			return serviceNamespace.Split('.').LastOrDefault(segment => VersionSegment.IsMatch(segment))?.ToLowerInvariant();
		}
	}
}
