/*
 * Tests the metrics helpers: bucket whitelisting with wildcard patterns, averaging by
 * TimerAggregator, bucket keys, conversion of a Metric into a KCuraMetric, and the fallback
 * metrics client. The theory rows trace the pattern rules case by case.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.DataContracts.DTOs.MetricsCollection;
using Relativity.Telemetry.MetricsCollection;
using Xunit;

namespace Backend.Tests.Metrics
{
	public class MetricsTests
	{
		// T1: whitelist check, timer aggregation, bucket keys, metric conversion, the metrics client.
		[Fact]
		public void Metrics_job()
		{
			var regulator = new MetricsRegulator(new List<string> { "App.*" });
			Assert.True(regulator.IsWhiteListed("App.Load"));
			Assert.False(regulator.IsWhiteListed("Other.Load"));

			// The values 10 and 20 average to 15.
			var timer = new TimerAggregator(10).Update(20);
			Assert.Equal(15, timer.FlushAverage());

			var workspace = Guid.NewGuid();
			var count = new Metric(DateTimeOffset.Now, "App.Load", workspace, "wf", MetricTypes.Counter, 3L);
			var text = new Metric(DateTimeOffset.Now, "App.Load", workspace, "wf", MetricTypes.PointInTimeString, "up");
			// The bucket key ignores the metric's type and value, so the counter and the string
			// metric with the same name, workspace and "wf" share a key.
			Assert.Equal(count.GetBucketKey(), text.GetBucketKey());
			Assert.NotEqual(count.GetBucketKey(), new BucketKey("App.Load", workspace, Guid.NewGuid(), "wf"));

			Assert.Equal(3L, KCuraMetric.FromMetric(count, "inst", "acct", null).ValueAsNumeric);
			var converted = KCuraMetric.FromMetric(text, "inst", "acct", null);
			Assert.Equal("up", converted.ValueAsText);
			// The source string metric's Value reads as an empty string here, while the converted
			// metric keeps "up" as its text.
			Assert.Equal(string.Empty, text.Value);

			// Once the lazy client is cleared, MetricsClient falls back to a NullMetricsCollector.
			Client.LazyMetricsClient = null;
			Assert.IsType<NullMetricsCollector>(Client.MetricsClient);
		}

		/// <summary>
		/// Matching ignores case and is anchored at the start of the name, so "App.*" misses
		/// "X.App.Load". Escaped "\*" matches only a literal star, and "\\" matches a backslash.
		/// "Billing." and "Required." buckets pass even with an empty pattern, but that bypass is
		/// case-sensitive.
		/// </summary>
		[Theory]
		[InlineData("App.*", "app.load.time", true)]
		[InlineData("App.*", "X.App.Load", false)]
		[InlineData("*.Load", "App.Load", true)]
		[InlineData(@"App.\*", "App.*", true)]
		[InlineData(@"App.\*", "App.Load", false)]
		[InlineData(@"App\\*", @"App\Load", true)]
		[InlineData("Billing.X", "billing.X", true)]
		[InlineData("", "billing.X", false)]
		[InlineData("", "Billing.X", true)]
		[InlineData("", "Required.X", true)]
		public void Whitelist_wildcards_and_always_allowed_buckets(string pattern, string bucket, bool expected)
		{
			var regulator = new MetricsRegulator(new List<string> { pattern });
			Assert.Equal(expected, regulator.IsWhiteListed(bucket));
		}

		[Fact]
		public void Timer_flush_resets_and_gives_zero_when_empty()
		{
			var timer = new TimerAggregator();
			// An empty timer flushes to 0 rather than dividing by zero.
			Assert.Equal(0, timer.FlushAverage());
			timer.Update(4).Update(8);
			Assert.Equal(6, timer.FlushAverage());
			timer.Update(1);
			// The earlier flush reset the timer, so only the single value 1 remains: (4 + 8) / 2 =
			// 6 came first, then 1.
			Assert.Equal(1, timer.FlushAverage());
		}
	}
}
