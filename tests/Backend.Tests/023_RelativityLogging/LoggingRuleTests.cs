/*
 * Unit-tests, one at a time, the pieces the logging jobs rely on. These are how a Rule matches
 * LoggerOptions and how ConfigurableSink sends an event to the first matching rule's sinks. They
 * also cover how ConfigFileReader parses sinks and the rules node and keeps its previous state on
 * broken XML, and what EDDSReader returns from an empty database. The last are how FileManager
 * picks the next log file at its size cap, how LoggerOptionsComparer keys loggers, and how TcpSink
 * ends the connection of a batch that fails part way.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using System.Xml;
using Relativity.Logging;
using Relativity.Logging.Configuration;
using Relativity.Logging.Configuration.ConfigReaders;
using Relativity.Logging.Configuration.EDDS;
using Relativity.Logging.Configuration.Serilog;
using Relativity.Logging.Sinks;
using Relativity.Logging.Sinks.ConfigSink;
using Relativity.Logging.Sinks.IOFile;
using Relativity.Logging.Tools;
using Serilog.Core;
using Serilog.Events;
using Serilog.Formatting;
using Serilog.Parsing;
using Xunit;

namespace Backend.Tests.RelativityLogging
{
	/// <summary>The rules the logging jobs rest on: matching, config parsing, rolling, the cache key.</summary>
	public class LoggingRuleTests
	{
		/// <summary>
		/// A sink that keeps each rendered message, so a test can tell whether any event reached
		/// it.
		/// </summary>
		private class Collect : List<string>, ILogEventSink
		{
			public void Emit(LogEvent logEvent) => Add(logEvent.RenderMessage());
		}

		/// <summary>
		/// System compares case-insensitively, so "Demo" matches "demo". "*" and an empty
		/// application both act as wildcards, while a named subsystem or application must match
		/// exactly.
		/// </summary>
		[Theory]
		[InlineData("Demo", "*", "", "demo", "Web", "App", true)]
		[InlineData("Demo", "Web", "App", "Demo", "Web", "App", true)]
		[InlineData("Demo", "Web", "*", "Demo", "Audit", "App", false)]
		[InlineData("Demo", "*", "App", "Demo", "Web", "Other", false)]
		[InlineData("Other", null, null, "Demo", "Web", "App", false)]
		public void RuleMatchesSystemSubSystemApplication(string system, string subSystem, string application, string optSystem, string optSubSystem, string optApplication, bool matches)
		{
			var rule = new Rule(null, system, subSystem, application, new List<string>(), LoggingLevel.Verbose);

			Assert.Equal(matches, rule.CompareRuleToOptions(new LoggerOptions { System = optSystem, SubSystem = optSubSystem, Application = optApplication }));
		}

		/// <summary>
		/// The Audit rule comes first at Warning and the catch-all second at Information. An Audit
		/// Error goes only to A, and an Audit Information goes nowhere: the Audit rule matches
		/// first, rejects it, and does not fall through to B. A Web Information goes to B, and a
		/// Web Debug is below both rules.
		/// </summary>
		[Theory]
		[InlineData("Audit", LogEventLevel.Error, "A")]
		[InlineData("Audit", LogEventLevel.Information, "")]
		[InlineData("Web", LogEventLevel.Information, "B")]
		[InlineData("Web", LogEventLevel.Debug, "")]
		public void FirstMatchingRuleDecidesByLevel(string subSystem, LogEventLevel level, string expectedSink)
		{
			Collect a = new Collect(), b = new Collect();
			var config = new SerilogLogConfiguration("App", "Web", "Demo")
			{
				Rules = new List<SerilogRule>
				{
					new SerilogRule(new Rule(null, "Demo", "Audit", "*", null, LoggingLevel.Warning), new List<ILogEventSink> { a }),
					new SerilogRule(new Rule(null, "Demo", "*", "*", null, LoggingLevel.Information), new List<ILogEventSink> { b })
				}
			};
			// The event carries only System and SubSystem properties. Routing follows them rather
			// than the configuration's own names, so a SubSystem of Audit reaches the Audit rule
			// even though the configuration says Web.
			var logEvent = new LogEvent(DateTimeOffset.Now, level, null, new MessageTemplateParser().Parse("event"), new[]
			{
				new LogEventProperty("System", new ScalarValue("Demo")),
				new LogEventProperty("SubSystem", new ScalarValue(subSystem))
			});

			new ConfigurableSink(config).Emit(logEvent);

			Assert.Equal(expectedSink, (a.Count > 0 ? "A" : string.Empty) + (b.Count > 0 ? "B" : string.Empty));
		}

		/// <summary>
		/// Points the reader at a missing file so nothing comes from disk, then loads the given XML
		/// directly.
		/// </summary>
		private static ConfigFileReader Reader(string xml)
		{
			var reader = new ConfigFileReader(new LoggerOptions { ConfigurationFileLocation = "/no/such/logging.xml" });
			reader.LoadXml(xml);
			return reader;
		}

		/// <summary>
		/// A file sink with no size gets 1000 MB. A missing logFileLocation, a bad URI or an
		/// unknown element becomes a NullSink named Error, and a non-numeric TCP port parses as 0
		/// instead of failing.
		/// </summary>
		[Theory]
		[InlineData("<fileSink name=\"F\" logFileLocation=\"/tmp/x\" />", "FileSinkConfig F 1000")]
		[InlineData("<fileSink name=\"F\" logFileLocation=\"/tmp/x\" maxFileSizeInMB=\"5\" />", "FileSinkConfig F 5")]
		[InlineData("<fileSink name=\"F\" />", "NullSink Error")]
		[InlineData("<dataGridSink name=\"G\" dataGridEndPoint=\"not a uri\" />", "NullSink Error")]
		[InlineData("<tcpSink name=\"T\" host=\"127.0.0.1\" port=\"x\" />", "TcpSinkConfig T 0")]
		[InlineData("<unknownSink name=\"U\" />", "NullSink Error")]
		public void ConfigFileSinksParse(string sinkXml, string expected)
		{
			Sink sink = Reader($"<kCuraLogging><sinks>{sinkXml}</sinks></kCuraLogging>").GetAllSinks().Single();

			// Appends the size or port for the two config types that carry one, so a single string
			// covers every case.
			string size = sink is FileSinkConfig file ? " " + file.MaxFileSizeInMB : sink is TcpSinkConfig tcp ? " " + tcp.Port : string.Empty;
			Assert.Equal(expected, sink.GetType().Name + " " + sink.Name + size);
		}

		/// <summary>
		/// Only the exact value "true" enables the rules, and masterLoggingConfiguration is
		/// case-sensitive, so "edds" is Unknown. The intervals 10 and "x" both read back as 30,
		/// while 45 is kept. The XML comment is skipped, and a rule with a lowercase or missing
		/// level is not counted.
		/// </summary>
		[Theory]
		[InlineData("enabled=\"true\" pollingInterval=\"45\"", "loggingLevel=\"Warning\"", "EDDS", true, 45, 1, MasterLoggingConfiguration.EDDS)]
		[InlineData("enabled=\"yes\" pollingInterval=\"10\"", "loggingLevel=\"warning\"", "edds", false, 30, 0, MasterLoggingConfiguration.Unknown)]
		[InlineData("pollingInterval=\"x\"", "", "File", false, 30, 0, MasterLoggingConfiguration.File)]
		public void ConfigFileRulesNodeParses(string rulesAttributes, string levelAttribute, string master, bool enabled, int polling, int rules, MasterLoggingConfiguration setting)
		{
			ConfigFileReader reader = Reader($"<kCuraLogging masterLoggingConfiguration=\"{master}\"><rules {rulesAttributes}>" +
				$"<!-- skipped --><rule system=\"S\" subSystem=\"*\" application=\"*\" {levelAttribute} sink=\"A;B\" /></rules></kCuraLogging>");

			Assert.Equal(enabled, reader.GetEnabled());
			Assert.Equal(polling, reader.GetPollingInterval());
			Assert.Equal(setting, reader.LoggingSetting);
			Assert.Equal(rules, reader.GetAllRules().Count);
		}

		[Fact]
		public void InvalidXmlKeepsThePreviousConfiguration()
		{
			ConfigFileReader reader = Reader("<kCuraLogging><rules enabled=\"true\" /></kCuraLogging>");

			// This XML is cut off, so the load fails and the reader keeps the enabled value from
			// the first load.
			reader.LoadXml("<kCuraLogging><rules enabled=\"false\"");

			Assert.True(reader.GetEnabled());
		}

		/// <summary>
		/// A database that reports a healthy connection but holds no sinks, rules or
		/// configurations.
		/// </summary>
		private class EmptyDatabase : IReadDatabase
		{
			public bool IsConnectionHealthy => true;
			public List<Sink> GetAllSinks() => new List<Sink>();
			public List<Rule> GetAllRules() => new List<Rule>();
			public List<Configuration> GetAllConfigurations() => new List<Configuration>();
		}

		[Fact]
		public void DatabaseWithoutAConfigurationDisablesLogging()
		{
			// With no configuration rows, the reader returns a configuration with logging off and
			// no rules.
			LogConfiguration configuration = new EDDSReader(new LoggerOptions { System = "Demo" }, new EmptyDatabase()).ReadConfiguation();

			Assert.False(configuration.LoggingEnabled);
			Assert.Empty(configuration.Rules);
		}

		/// <summary>
		/// With a 1 MB cap, each full 1 MB file already present moves the choice to the next index.
		/// No files gives _0, and three full files, _0 to _2, give _3.
		/// </summary>
		[Theory]
		[InlineData(0, "_0.log")]
		[InlineData(1, "_1.log")]
		[InlineData(3, "_3.log")]
		public void FileSinkRollsToTheNextFileAtTheSizeCap(int fullFiles, string expectedEnd)
		{
			string folder = Path.Combine(Path.GetTempPath(), "rolling-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			var options = new LoggerOptions { System = "Roll" };
			// The expected names use today's UTC date in yyyyMMdd form after the System name.
			string today = DateTime.UtcNow.ToString("yyyyMMdd");
			for (int i = 0; i < fullFiles; i++)
			{
				File.WriteAllBytes(Path.Combine(folder, $"Roll_{today}_{i}.log"), new byte[1024 * 1024]);
			}

			var manager = new FileManager(new FileSinkConfig("F", folder, 1), options, folder);

			Assert.EndsWith($"Roll_{today}{expectedEnd}", manager.BestFileName());
		}

		/// <summary>
		/// Unlike rule matching, System compares case-sensitively here, and sink parameters take
		/// part in the key. Different seq URLs, or a URL on only one side, make the options
		/// distinct.
		/// </summary>
		[Theory]
		[InlineData("Demo", "Demo", null, null, true)]
		[InlineData("Demo", "demo", null, null, false)]
		[InlineData("Demo", "Demo", "url-a", "url-a", true)]
		[InlineData("Demo", "Demo", "url-a", "url-b", false)]
		[InlineData("Demo", "Demo", "url-a", null, false)]
		public void OptionsComparerKeysLoggers(string system1, string system2, string parameter1, string parameter2, bool same)
		{
			var x = new LoggerOptions { System = system1, SubSystem = "Web", ConfigurationFileLocation = "/a.xml" };
			var y = new LoggerOptions { System = system2, SubSystem = "Web", ConfigurationFileLocation = "/a.xml" };
			if (parameter1 != null) x.AddSinkParameter("seq-sink-server-url", parameter1);
			if (parameter2 != null) y.AddSinkParameter("seq-sink-server-url", parameter2);
			var comparer = new LoggerOptionsComparer();

			Assert.Equal(same, comparer.Equals(x, y));
			// Hash codes are checked only for equal pairs, since unequal options may still share a
			// hash.
			if (same) Assert.Equal(comparer.GetHashCode(x), comparer.GetHashCode(y));
		}

		/// <summary>
		/// Writes the template text as-is, so the listener receives exactly the message text.
		/// </summary>
		private class MessageFormatter : ITextFormatter
		{
			// An event that can't be formatted fails the batch after the connection is open.
			public void Format(LogEvent logEvent, TextWriter output) => output.Write(logEvent.MessageTemplate.Text == "unformattable" ? throw new FormatException() : logEvent.MessageTemplate.Text);
		}

		private class BatchTcpSink : TcpSink
		{
			public BatchTcpSink(int port) : base(new TcpSinkConnectionInfo(IPAddress.Loopback, port), new MessageFormatter(), 10, TimeSpan.FromHours(1), null)
			{
			}

			/// <summary>
			/// Calls the protected EmitBatchAsync directly, so the test decides exactly which
			/// events form one batch.
			/// </summary>
			public Task Emit(params string[] messages) => EmitBatchAsync(messages.Select(m => new LogEvent(DateTimeOffset.Now, LogEventLevel.Information, null, new MessageTemplateParser().Parse(m), new LogEventProperty[0])));
		}

		[Fact]
		public void TcpSinkClosesTheConnectionOfAFailedBatch()
		{
			var listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			// The task is not awaited here: the batch runs while the listener accepts its
			// connection.
			Task batch = new BatchTcpSink(((IPEndPoint)listener.LocalEndpoint).Port).Emit("sent", "unformattable");

			using (TcpClient server = listener.AcceptTcpClient())
			{
				// Left open, the connection would never end and the read would time out.
				server.ReceiveTimeout = 10000;
				// Only "sent" arrives. The first event is written, the second throws while being
				// formatted, and ReadToEnd finishes because the sink closed the connection.
				Assert.Equal("sent", new StreamReader(server.GetStream()).ReadToEnd());
			}

			listener.Stop();
			// Wait wraps the formatting failure in an AggregateException, so the FormatException
			// is its inner exception.
			Assert.IsType<FormatException>(Assert.Throws<AggregateException>(() => batch.Wait()).InnerException);
		}
	}
}
