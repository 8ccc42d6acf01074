/*
 * Runs the logging library end to end. LogFactory.GetLogger builds loggers from either an XML
 * config file or an in-code LogConfiguration, and rules pick sinks by system, subsystem,
 * application and level. The tests then read back what reached the memory, file and TCP sinks.
 * MemoryMessages filters the shared MemorySink list by the System property, so each test logs
 * under its own System name. WaitFor polls for sinks that write later, and the tests expect both
 * config file edits and ReloadConfig to reach loggers already handed out.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Relativity.Logging;
using Relativity.Logging.Configuration;
using Relativity.Logging.Configuration.Sinks;
using Relativity.Logging.Factory;
using Relativity.Logging.Sinks;
using Relativity.Logging.Tools;
using Xunit;

namespace Backend.Tests.RelativityLogging
{
	/// <summary>
	/// The logging jobs L1, L2, L3 and L5 through LogFactory and the sink factory. The memory sinks write into one
	/// process-wide list: the class runs apart from all others.
	/// </summary>
	[Collection(Backend.Tests.RelativityTransfer.RunApartCollection.Name)]
	public class LoggingJobTests
	{
		/// <summary>
		/// Gives each test a new, uniquely named temp folder, so log files and configs never
		/// collide between tests.
		/// </summary>
		private static string NewFolder()
		{
			string folder = Path.Combine(Path.GetTempPath(), "logging-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			return folder;
		}

		/// <summary>
		/// Builds the config XML with the file configuration as master. Audit events go only to
		/// Mem, at Error and above, and all other events go to File1, Tcp1 and Mem at the given
		/// level. The caller's sinks XML defines File1 and Tcp1; when it is empty, the rule names
		/// sinks that are not defined.
		/// </summary>
		private static string Config(string enabled, string level, string sinks) =>
			$"<kCuraLogging masterLoggingConfiguration=\"File\"><rules enabled=\"{enabled}\">" +
			$"<rule system=\"*\" subSystem=\"Audit\" application=\"*\" loggingLevel=\"Error\" sink=\"Mem\" />" +
			$"<rule system=\"*\" subSystem=\"*\" application=\"*\" loggingLevel=\"{level}\" sink=\"File1;Tcp1;Mem\" />" +
			$"</rules><sinks>{sinks}<memorySink name=\"Mem\" /></sinks></kCuraLogging>";

		/// <summary>
		/// System is stored as a rendered scalar, so it compares with its quotes: System L2 matches
		/// "\"L2\"". The list is copied first, so the query runs on a snapshot, and each entry
		/// renders as its level, a space and its message.
		/// </summary>
		private static List<string> MemoryMessages(string system) =>
			MemorySink.MemoryLogList.ToList()
				.Where(e => e.Properties["System"].ToString() == "\"" + system + "\"")
				.Select(e => e.Level + " " + e.RenderMessage()).ToList();

		/// <summary>
		/// Polls every 200 ms for up to 20 seconds and returns the final check, so a condition that
		/// turns true right at the timeout still counts.
		/// </summary>
		private static bool WaitFor(Func<bool> done)
		{
			var watch = Stopwatch.StartNew();
			// A read that meets the sink's writer holding the file is tried again.
			Func<bool> tried = () => { try { return done(); } catch (IOException) { return false; } };
			while (!tried() && watch.Elapsed < TimeSpan.FromSeconds(20))
			{
				Thread.Sleep(200);
			}

			return tried();
		}

		[Fact]
		public void L1_ConfigFileRulesRouteEventsToFileTcpAndMemorySinks()
		{
			string folder = NewFolder();
			// Port 0 lets the OS choose a free port, which is then read back for the sink's
			// config.
			var listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			var received = new StringBuilder();
			// The sink connects once per batch, so the events may come over more than one connection.
			var reader = new Thread(() =>
			{
				try
				{
					while (true)
					{
						using (TcpClient client = listener.AcceptTcpClient())
						using (var text = new StreamReader(client.GetStream()))
						{
							// ReadToEnd returns only when the sink closes its connection, so each
							// connection's text is appended whole.
							string got = text.ReadToEnd();
							lock (received) { received.Append(got); }
						}
					}
				}
				catch (Exception)
				{
					// the listener was stopped
				}
			}) { IsBackground = true };
			reader.Start();
			string config = Path.Combine(folder, "logging.xml");
			File.WriteAllText(config, Config("true", "Information",
				$"<fileSink name=\"File1\" logFileLocation=\"{folder}/logs\" /><tcpSink name=\"Tcp1\" host=\"127.0.0.1\" port=\"{port}\" />"));
			// The port is part of the System name, so this run's memory events are told apart from
			// any other L1 run in the same process.
			var options = new LoggerOptions { ConfigurationFileLocation = config, System = "L1" + port, SubSystem = "Web", Application = "Tests" };

			ILog logger = LogFactory.GetLogger(options);
			// Debug is below the Information rule, so no sink receives it.
			logger.LogDebug("below the rule");
			logger.LogInformation("hello {Name}", "file");
			logger.LogError("failed");

			Assert.True(logger.IsEnabled);
			// The memory sink is checked at once, while the file and TCP sinks are polled below.
			// The quoted "file" shows the property was rendered as a string scalar.
			Assert.Equal(new[] { "Information hello \"file\"", "Error failed" }, MemoryMessages(options.System));
			string logs = Path.Combine(folder, "logs");
			// Waits for exactly one log file holding two lines: the Information event and the
			// Error event.
			Assert.True(WaitFor(() => Directory.Exists(logs) && Directory.GetFiles(logs).Length == 1 && File.ReadAllLines(Directory.GetFiles(logs)[0]).Length == 2));
			// The lines are read again as UTF-16 via Encoding.Unicode, the encoding the test
			// expects the file sink to write.
			string[] lines = File.ReadAllLines(Directory.GetFiles(logs)[0], Encoding.Unicode);
			Assert.Contains("\"RenderedMessage\":\"hello \\\"file\\\"\"", lines[0]);
			Assert.Contains("\"Level\":\"Error\"", lines[1]);
			Assert.Contains("\"SubSystem\":\"Web\"", lines[1]);
			Assert.True(WaitFor(() => { lock (received) { return received.ToString().Contains("failed"); } }));
			listener.Stop();
		}

		[Fact]
		public void L2_ConfigurationBuiltInCode()
		{
			// This rule sends only events from loggers whose System is L2, at Warning and above,
			// to Mem.
			var configuration = new LogConfiguration
			{
				LoggingEnabled = true,
				Sinks = new List<Sink> { new MemorySinkConfig("Mem") },
				Rules = new List<Rule> { new Rule(null, "L2", "*", "*", new List<string> { "Mem" }, LoggingLevel.Warning) }
			};
			var options = new LoggerOptions { System = "L2", SubSystem = "Code", Application = "Tests" };

			ILog logger = LogFactory.GetLogger(options, configuration);
			logger.LogInformation("dropped");
			// The Information call is below Warning and is dropped, and the numeric property
			// renders without quotes, giving "kept 1".
			logger.LogWarning("kept {Count}", 1);

			// A valid in-code configuration yields a real logger rather than the NullLogger
			// fallback.
			Assert.IsNotType<NullLogger>(logger);
			Assert.Equal(new[] { "Warning kept 1" }, MemoryMessages("L2"));
		}

		[Fact]
		public void L3_EditingTheConfigFileReloadsTheLogger()
		{
			string folder = NewFolder();
			string config = Path.Combine(folder, "logging.xml");
			File.WriteAllText(config, Config("true", "Information", string.Empty));
			var options = new LoggerOptions { ConfigurationFileLocation = config, System = "L3", SubSystem = "Web" };
			ILog logger = LogFactory.GetLogger(options);
			Assert.True(logger.IsEnabled);

			// Rewriting the file with rules disabled is expected to reach the live logger after a
			// delay, which WaitFor covers.
			File.WriteAllText(config, Config("false", "Information", string.Empty));

			Assert.True(WaitFor(() => !logger.IsEnabled));
			logger.LogError("not written");
			Assert.Empty(MemoryMessages("L3"));
		}

		[Fact]
		public void L3_ReloadReachesEveryLoggerBuiltOnTheConfiguration()
		{
			var configuration = new LogConfiguration
			{
				LoggingEnabled = true,
				Sinks = new List<Sink> { new MemorySinkConfig("Mem") },
				Rules = new List<Rule> { new Rule(null, "*", "*", "*", new List<string> { "Mem" }, LoggingLevel.Information) }
			};
			// Both loggers are built on the same configuration object, so a single ReloadConfig
			// after the change turns both off.
			ILog first = LogFactory.GetLogger(new LoggerOptions { System = "L3a" }, configuration);
			ILog second = LogFactory.GetLogger(new LoggerOptions { System = "L3b" }, configuration);

			configuration.LoggingEnabled = false;
			configuration.ReloadConfig();
			first.LogError("not written");
			second.LogError("not written");

			Assert.Empty(MemoryMessages("L3a").Concat(MemoryMessages("L3b")));
		}

		/// <summary>
		/// Both cases leave the logger with no readable configuration: an empty connection string
		/// with a missing file, or an unparseable connection string with no file. In either case
		/// GetLogger returns a NullLogger instead of throwing. A fresh System value keeps these
		/// options distinct from any logger built earlier.
		/// </summary>
		[Theory]
		[InlineData("", "/no/such/folder/logging.xml")]
		[InlineData("not a connection string", "")]
		public void UnreadableConfigurationGivesNullLogger(string connectionString, string configFile)
		{
			var options = new LoggerOptions { ConnectionString = connectionString, ConfigurationFileLocation = configFile, System = "None" + Guid.NewGuid() };

			Assert.IsType<NullLogger>(LogFactory.GetLogger(options));
		}

		[Fact]
		public void L5_SinkFactoryBuildsEachSinkFromConfig()
		{
			var options = new LoggerOptions { System = "L5" };
			var factory = new SerilogSinkFactory(options);
			Func<Sink, string> built = sink => factory.GetSink(sink).GetType().Name;

			// Without the sink parameters they need, the Seq, EDDS and Relativity HTTP configs
			// each produce a NullSink.
			Assert.Equal("NullSink", built(new SeqSinkConfig("Seq", 10, 5)));
			Assert.Equal("NullSink", built(new EddsLogSinkConfig("Edds")));
			Assert.Equal("NullSink", built(new RelativityHttpSinkConfig("Http", 10, 5)));
			// The parameters are added to the same options object the factory holds, after which
			// it builds the real Seq and HTTP sinks.
			options.AddSinkParameter(SeqSinkConfig.ServerUrlSinkParameterKey, new Uri("http://127.0.0.1:5341"));
			options.AddSinkParameter(RelativityHttpSinkConfig.InstanceUrlSinkParameterKey, new Uri("http://127.0.0.1:5342"));
			options.AddSinkParameter(RelativityHttpSinkConfig.CredentialSinkParameterKey, new NetworkCredential("user", "secret"));
			Assert.Equal("SeqSink", built(new SeqSinkConfig("Seq", 10, 5)));
			Assert.Equal("RelativityHttpSink", built(new RelativityHttpSinkConfig("Http", 10, 5)));
			// The remaining configs carry their own endpoints and need no sink parameters.
			Assert.Equal("EventCollectorSink", built(new SplunkSinkConfig("Splunk", "http://127.0.0.1:8088/", "token")));
			Assert.Equal("LogentriesSink", built(new LogentriesSinkConfig("Le", "token")));
			Assert.Equal("ElasticsearchSink", built(new DataGridSinkConfig("Grid", new Uri("http://127.0.0.1:9200"))));
			Assert.Equal("MSSqlServerSink", built(new SQLSinkConfig("Sql", "Data Source=127.0.0.1", "Logs")));
			Assert.Equal("TcpSink", built(new TcpSinkConfig("Tcp", "127.0.0.1", 5170)));
			Assert.Equal("MemorySink", built(new MemorySinkConfig("Mem")));
		}
	}
}
