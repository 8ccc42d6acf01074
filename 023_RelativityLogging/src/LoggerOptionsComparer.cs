using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Logging
{
	/// <summary>
	/// Keys LogFactory's logger cache: two options get the same logger when every field that goes
	/// into building it (the matching fields, the config sources and the sink parameters) is equal.
	/// </summary>
	internal class LoggerOptionsComparer : IEqualityComparer<LoggerOptions>
	{
		public bool Equals(LoggerOptions x, LoggerOptions y)
		{
			if (ReferenceEquals(x, y))
			{
				return true;
			}

			if (x == null || y == null)
			{
				return false;
			}

			return string.Equals(x.System, y.System, StringComparison.Ordinal)
				&& string.Equals(x.SubSystem, y.SubSystem, StringComparison.Ordinal)
				&& string.Equals(x.Application, y.Application, StringComparison.Ordinal)
				&& string.Equals(x.ConfigurationFileLocation, y.ConfigurationFileLocation, StringComparison.Ordinal)
				&& string.Equals(x.ConnectionString, y.ConnectionString, StringComparison.Ordinal)
				&& x.SinkParameters.Count == y.SinkParameters.Count
				&& x.SinkParameters.All(p => y.SinkParameters.TryGetValue(p.Key, out object value) && Equals(p.Value, value));
		}

		public int GetHashCode(LoggerOptions obj)
		{
			unchecked
			{
				var hashCode = obj.System?.GetHashCode() ?? 0;
				hashCode = (hashCode * 397) ^ (obj.SubSystem?.GetHashCode() ?? 0);
				hashCode = (hashCode * 397) ^ (obj.Application?.GetHashCode() ?? 0);
				hashCode = (hashCode * 397) ^ (obj.ConfigurationFileLocation?.GetHashCode() ?? 0);
				hashCode = (hashCode * 397) ^ (obj.ConnectionString?.GetHashCode() ?? 0);
				return hashCode;
			}
		}
	}
}
