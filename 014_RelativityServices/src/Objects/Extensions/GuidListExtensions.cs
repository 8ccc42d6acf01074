namespace Relativity.Services.Objects.Extensions
{
	using System;
	using System.Collections.Generic;
	using System.Linq;

	/// <summary>
	/// Contains extension methods to simplify working with a lists of guids.
	/// </summary>
	public static class GuidListExtensions
	{
		/// <summary>
		/// Gets an optional guid from a list of guids.
		/// </summary>
		/// <param name="guids">The list of guids to get a value from.</param>
		/// <returns>A guid, or null if there are no guids.</returns>
		public static Guid? GetOptionalGuid(this IEnumerable<Guid> guids)
		{
			// The sequence is enumerated twice, once by Any and once by First. A lazy source is
			// therefore evaluated twice and should yield the same first element both times.
			return (guids == null || !guids.Any()) ? (Guid?)null : guids.First();
		}
	}
}
