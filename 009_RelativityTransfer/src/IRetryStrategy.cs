namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Defines the retry strategy used by a transfer request.
	/// </summary>
	public interface IRetryStrategy
	{
		/// <summary>
		/// Gets the function that calculates the wait period for a given retry attempt.
		/// </summary>
		Func<int, TimeSpan> Calculation { get; }
	}
}
