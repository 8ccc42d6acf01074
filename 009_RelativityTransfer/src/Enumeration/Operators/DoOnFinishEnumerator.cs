using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

namespace Relativity.Transfer.Enumeration.Operators
{
	/// <summary>
	/// Wraps an <see cref="IEnumerator{T}"/> implementation with a <see cref="Action"/> that is invoked after the enumeration finish.
	/// </summary>
	/// <typeparam name="T">The type being enumerated.</typeparam>
	internal sealed class DoOnFinishEnumerator<T> : IEnumerator<T>
	{
		private readonly IEnumerator<T> _source;
		private readonly Action _onEndHandler;
		private readonly CancellationToken _cancellationToken;

		/// <summary>
		/// Constructor. Creates a new instance of the <see cref="DoOnFinishEnumerator{T}"/> class.
		/// </summary>
		/// <param name="source">The wrapped <see cref="IEnumerator{T}"/> implementation.</param>
		/// <param name="onEndHandler">The <see cref="Action"/> that is invoked after the enumeration finish.</param>
		/// <param name="cancellationToken">The <see cref="CancellationToken"/> used to control cancellation.</param>
		internal DoOnFinishEnumerator(IEnumerator<T> source, Action onEndHandler, CancellationToken cancellationToken)
		{
			this._source = source;
			this._onEndHandler = onEndHandler;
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
				return true;
			}
			else
			{
				this._onEndHandler();
				return false;
			}
		}
	}
}
