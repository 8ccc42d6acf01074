using System;

namespace Relativity.Transfer
{
	/// <summary>
	/// A retry strategy that calculates the interval based
	/// on the number of attempts raised to the power of two.
	/// </summary>
	internal sealed class RetryExpBackoffStrategy : IRetryStrategy
	{
		/// <summary>
		/// Gets the calculation of the wait interval for a given attempt.
		/// </summary>
		/// <value>The function that returns the interval for an attempt.</value>
		public Func<int, TimeSpan> Calculation
		{
			// The wait is 2^attempt seconds with no cap: attempt 0 waits 1s, attempt 3 waits 8s,
			// and attempt 10 waits 1024s. A large enough attempt makes TimeSpan.FromSeconds
			// overflow.
			get { return i => TimeSpan.FromSeconds(Math.Pow(2, i)); }
		}
	}

	/// <summary>
	/// A retry strategy that runs at a fixed interval.
	/// </summary>
	internal sealed class RetryFixedTimeStrategy : IRetryStrategy
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="RetryFixedTimeStrategy" /> class.
		/// </summary>
		public RetryFixedTimeStrategy()
			: this(30)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="RetryFixedTimeStrategy" /> class.
		/// </summary>
		/// <param name="seconds">The number of seconds to wait.</param>
		public RetryFixedTimeStrategy(double seconds)
		{
			// No range check is made; the value is used as given.
			this.WaitSeconds = seconds;
		}

		/// <summary>
		/// The default wait time.
		/// </summary>
		public const double DefaultWaitSeconds = 30;

		/// <summary>
		/// Gets the calculation of the wait interval for a given attempt.
		/// </summary>
		/// <value>The function that returns the interval for an attempt.</value>
		public Func<int, TimeSpan> Calculation
		{
			// The attempt number is ignored. WaitSeconds is read on every call, so changing it
			// after the strategy is handed out changes later intervals.
			get { return i => TimeSpan.FromSeconds(WaitSeconds); }
		}

		/// <summary>
		/// Gets or sets the wait seconds.
		/// </summary>
		/// <value>The wait seconds.</value>
		public double WaitSeconds { get; set; }
	}

	/// <summary>
	/// Contains the retry strategies.
	/// </summary>
	public static class RetryStrategies
	{
		/// <summary>
		/// Creates an exponential back off strategy.
		/// A retry strategy that calculates the interval based
		/// on the number of attempts raised to the power of two.
		/// </summary>
		/// <returns>An instance of the strategy.</returns>
		public static IRetryStrategy CreateExpBackoffStrategy()
		{
			// A new instance is created on each call; the strategy holds no state.
			return new RetryExpBackoffStrategy();
		}

		/// <summary>
		/// A retry strategy that runs at a fixed interval.
		/// </summary>
		/// <param name="seconds">The number of seconds to wait between checks.</param>
		/// <returns>An instance of the strategy.</returns>
		public static IRetryStrategy CreateFixedTimeStrategy(double seconds)
		{
			// Same range rule as the constructor: the seconds value is not checked.
			return new RetryFixedTimeStrategy(seconds);
		}
	}
}
