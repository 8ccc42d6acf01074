using Relativity.Transfer.Enumeration.Filters;
using System;
using System.Collections.Generic;
using System.Threading;

namespace Relativity.Transfer.Enumeration.Operators
{
	/// <summary>
	/// Class defining custom LINQ operators.
	/// </summary>
	internal static class OperatorExtensions
	{
		/// <summary>
		/// Filters an <see cref="IEnumerator{T}"/> sequence based on a predicate. Invokes an <see cref="Action"/> whenever the predicate is met.
		/// </summary>
		/// <typeparam name="T">The type of item to filter.</typeparam>
		/// <param name="source">The source sequence of items to filter.</param>
		/// <param name="filters">The filters which must be applied to each item in the sequence. The output sequence will be composed of items that pass all the provided filters.</param>
		/// <param name="doWhenFilterIsMet">The <see cref="Action"/> that is invoked whenever is met the predicate.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> used to control cancellation.</param>
		/// <returns>A new instance of the <see cref="MultiFilterEnumerator{T}"/> class.</returns>
		internal static IEnumerator<T> WithFilters<T>(this IEnumerator<T> source, IEnumerable<IFilter<T>> filters, Action<T, IFilter<T>> doWhenFilterIsMet, CancellationToken cancellationToken)
		{
			return new MultiFilterEnumerator<T>(source, filters, doWhenFilterIsMet, cancellationToken);
		}

		/// <summary>
		/// Wraps an <see cref="IEnumerator{T}"/> implementation with an <see cref="Action"/> that is invoked after each iteration.
		/// </summary>
		/// <typeparam name="T">The type being enumerated.</typeparam>
		/// <param name="source">The wrapped <see cref="IEnumerator{T}"/> implementation.</param>
		/// <param name="handler">The <see cref="Action"/> that is invoked after each item.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> used to control cancellation.</param>
		/// <returns>A new instance of the <see cref="DoOnNextEnumerator{T}"/> class.</returns>
		internal static IEnumerator<T> OnNext<T>(this IEnumerator<T> source, Action<T> handler, CancellationToken cancellationToken)
		{
			return new DoOnNextEnumerator<T>(source, handler, cancellationToken);
		}

		/// <summary>
		/// Wraps an <see cref="IEnumerator{T}"/> implementation with a <see cref="Action"/> that is invoked after the enumeration finish.
		/// </summary>
		/// <typeparam name="T">The type being enumerated.</typeparam>
		/// <param name="source">The wrapped <see cref="IEnumerator{T}"/> implementation.</param>
		/// <param name="handler">The <see cref="Action"/> that is invoked after the enumeration finish.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> used to control cancellation.</param>
		/// <returns>A new instance of the <see cref="DoOnFinishEnumerator{T}"/> class.</returns>
		internal static IEnumerator<T> OnFinish<T>(this IEnumerator<T> source, Action handler, CancellationToken cancellationToken)
		{
			return new DoOnFinishEnumerator<T>(source, handler, cancellationToken);
		}
	}
}
