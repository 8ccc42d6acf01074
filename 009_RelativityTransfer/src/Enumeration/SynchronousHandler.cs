/*
 * Adapts a delegate to IEnumerationHandler: Report runs the action inline, so its exceptions reach
 * the reporting caller.
 */
using System;
using Relativity.Transfer.Enumeration.Interfaces;

namespace Relativity.Transfer.Enumeration
{
	public class SynchronousHandler<T> : IEnumerationHandler<T>
	{
		private readonly Action<T> action;

		public SynchronousHandler(Action<T> action)
		{
			this.action = action;
		}

		public void Report(T value)
		{
			action.Invoke(value);
		}
	}
}
