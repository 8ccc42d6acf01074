using Relativity.Transfer.Enumeration.Filters;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace Relativity.Transfer.Enumeration.Operators
{
	/// <summary>
	/// Filters an <see cref="IEnumerator{T}"/> sequence based on a predicate. Invokes an <see cref="Action"/> whenever the predicate is met.
	/// </summary>
	/// <typeparam name="T">The type of item to filter.</typeparam>
	internal sealed class MultiFilterEnumerator<T> : IEnumerator<T>
	{
		private readonly IEnumerator<T> _source;
		private readonly IEnumerable<IFilter<T>> filters;
		private readonly Action<T, IFilter<T>> _filterAction;
		private readonly CancellationToken _cancellationToken;

		/// <summary>
		/// Constructor. Creates a new instance of the <see cref="MultiFilterEnumerator{T}"/> class.
		/// </summary>
		/// <param name="source">The wrapped <see cref="IEnumerator{T}"/> implementation.</param>
		/// <param name="filters">The filters which must be applied to each item in the sequence. The output sequence will be composed of items that pass all the provided filters.</param>
		/// <param name="filterAction">The <see cref="Action{T}"/> that is invoked whenever is met the predicate.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> used to control cancellation.</param>
		internal MultiFilterEnumerator(IEnumerator<T> source, IEnumerable<IFilter<T>> filters, Action<T, IFilter<T>> filterAction, CancellationToken cancellationToken)
		{
			this._source = source;
			this.filters = filters;
			this._filterAction = filterAction;
			this._cancellationToken = cancellationToken;
		}

		/// <inheritdoc />
		public void Reset()
		{
			this._source.Reset();
		}

		/// <inheritdoc />
		object IEnumerator.Current => this.Current;

		/// <inheritdoc />
		public T Current => this._source.Current;

		/// <inheritdoc />
		public void Dispose()
		{
			this._source.Dispose();
		}

		/// <inheritdoc />
		public bool MoveNext()
		{
			while (true)
			{
				this._cancellationToken.ThrowIfCancellationRequested();

				if (!this._source.MoveNext())
				{
					return false;
				}

				IFilter<T> filterRequest = this.filters.FirstOrDefault(x => x.IsMet(this._source.Current));
				if (filterRequest == null)
				{
					return true;
				}

				this._filterAction(this._source.Current, filterRequest);
			}
		}
	}
}
