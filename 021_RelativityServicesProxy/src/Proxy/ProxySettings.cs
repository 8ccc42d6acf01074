using System;
using System.Globalization;

namespace Relativity.Services.Proxy
{
	/// <summary>
	/// Where a Kepler client sends its calls, the authorization header it sends with them and the culture it asks for.
	/// </summary>
	public class ProxySettings
	{
		public Uri BaseAddress { get; set; }

		public string AuthHeader { get; set; }

		public CultureInfo CurrentCulture { get; set; }
	}
}
