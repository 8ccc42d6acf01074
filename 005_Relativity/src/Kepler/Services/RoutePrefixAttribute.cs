/*
 * Interface attribute pairing a prefix string with a VersioningStrategy. The one-argument
 * constructor sets versioning to VersioningStrategy.None, and both values are fixed after
 * construction.
 */
using System;

namespace Relativity.Kepler.Services
{
	[AttributeUsage(AttributeTargets.Interface)]
	public class RoutePrefixAttribute : Attribute
	{
		public RoutePrefixAttribute(string prefix)
		{
			this.Prefix = prefix;
			this.Versioning = VersioningStrategy.None;
		}

		public RoutePrefixAttribute(string prefix, VersioningStrategy versioning)
		{
			this.Prefix = prefix;
			this.Versioning = versioning;
		}

		public string Prefix { get; }
		public VersioningStrategy Versioning { get; }
	}
}
