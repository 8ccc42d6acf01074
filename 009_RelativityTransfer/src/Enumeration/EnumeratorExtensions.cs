/*
 * Wraps an enumerator as a lazy sequence that starts from its current position and neither resets
 * nor disposes it.
 */
using System.Collections.Generic;

namespace Relativity.Transfer.Enumeration
{
	internal static class EnumeratorExtensions
	{
		internal static IEnumerable<T> ToIEnumerable<T>(this IEnumerator<T> enumerator)
		{
			while (enumerator.MoveNext())
			{
				yield return enumerator.Current;
			}
		}
	}
}
