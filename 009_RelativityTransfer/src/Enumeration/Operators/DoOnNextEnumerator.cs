using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

namespace Relativity.Transfer.Enumeration.Operators
{
	/// <summary>
	/// Wraps an <see cref="IEnumerator{T}"/> implementation with an <see cref="Action"/> that is invoked after each iteration.
	/// </summary>
	/// <typeparam name="T">The type being enumerated.</typeparam>
	internal sealed class DoOnNextEnumerator<T> : IEnumerator<T>
	{
		private readonly IEnumerator<T> _source;
		private readonly Action<T> _handler;
		private readonly CancellationToken _cancellationToken;

		/// <summary>
		/// Constructor. Creates a new instance of the <see cref="DoOnNextEnumerator{T}"/> class.
		/// </summary>
		/// <param name="source">The wrapped <see cref="IEnumerator{T}"/> implementation.</param>
		/// <param name="handler">The <see cref="Action"/> that is invoked after each item.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> used to control cancellation.</param>
		internal DoOnNextEnumerator(IEnumerator<T> source, Action<T> handler, CancellationToken cancellationToken)
		{
			this._source = source;
			this._handler = handler;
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
			this._cancellationToken.ThrowIfCancellationRequested();
			if (this._source.MoveNext())
			{
				this._handler(this._source.Current);
				return true;
			}

			return false;
		}
	}
}
