/*
 * Turns each bucket=milliseconds argument into a timer Metric and keeps it only when
 * MetricsRegulator whitelists its bucket. Kept values are folded into one TimerAggregator per
 * bucket key, and the results print in bucket order with their count and average.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using Relativity.Services.DataContracts.DTOs.MetricsCollection;

namespace TelemetryExample
{
	/// <summary>
	/// Checks timer metrics against a whitelist and prints the average of each whitelisted bucket.
	/// Usage: TelemetryExample.exe &lt;pattern[,pattern...]&gt; &lt;bucket=milliseconds&gt;...
	/// </summary>
	public static class Program
	{
		public static int Main(string[] args)
		{
			if (args.Length < 2)
			{
				Console.WriteLine("Usage: TelemetryExample.exe <pattern[,pattern...]> <bucket=milliseconds>...");
				return 1;
			}

			var regulator = new MetricsRegulator(args[0].Split(',').ToList());
			var timers = new ConcurrentDictionary<BucketKey, TimerAggregator>();
			foreach (var arg in args.Skip(1))
			{
				var parts = arg.Split('=');
				double milliseconds;
				// The number parses with the current culture. An argument with a second '=' fails
				// the length check and is skipped.
				if (parts.Length != 2 || !double.TryParse(parts[1], out milliseconds))
				{
					Console.WriteLine($"{arg}: not bucket=milliseconds, skipped");
					continue;
				}

				var metric = new Metric(DateTimeOffset.Now, parts[0], null, null, MetricTypes.Timer, milliseconds);
				var whiteListed = regulator.IsWhiteListed(metric.Bucket);
				Console.WriteLine($"{metric.Bucket}: {(whiteListed ? "whitelisted" : "dropped")}");
				if (whiteListed)
				{
					// The first value for a key creates its aggregator. Later values go through
					// Update, and the aggregator it returns is the one stored.
					timers.AddOrUpdate(metric.GetBucketKey(), key => new TimerAggregator(milliseconds), (key, timer) => timer.Update(milliseconds));
				}
			}

			foreach (var pair in timers.OrderBy(p => p.Key.Bucket))
			{
				// The count is read before FlushAverage is called on the same aggregator.
				var count = pair.Value.NumValues;
				Console.WriteLine($"{pair.Key.Bucket}: {count} value(s), average {pair.Value.FlushAverage()} ms");
			}
			return 0;
		}
	}
}
