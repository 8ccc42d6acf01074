// Logging example: builds a logger from an XML config file through LogFactory and writes the
// given messages at the given levels; the config's rules route them to its sinks.
//   Logging.exe <config.xml> <System> <SubSystem> <Application> [<Level> <message>]...
// With no level/message pairs it reads "Level message" lines from standard input until it ends,
// so the config file can be changed while it runs. Levels: Verbose, Debug, Information,
// Warning, Error, Fatal.
using System;
using System.IO;
using System.Linq;
using Relativity.Logging;
using Relativity.Logging.Factory;
using Relativity.Logging.Sinks;

namespace LoggingExample
{
	internal static class Program
	{
		private static int Main(string[] args)
		{
			if (args.Length < 4 || args.Length % 2 != 0)
			{
				Console.Error.WriteLine("usage: Logging.exe <config.xml> <System> <SubSystem> <Application> [<Level> <message>]...");
				return 1;
			}

			var options = new LoggerOptions
			{
				ConfigurationFileLocation = Path.GetFullPath(args[0]),
				System = args[1],
				SubSystem = args[2],
				Application = args[3]
			};
			ILog logger = LogFactory.GetLogger(options);
			Console.WriteLine($"logger: {logger.GetType().Name}, enabled: {logger.IsEnabled}");

			if (args.Length > 4)
			{
				for (int i = 4; i < args.Length; i += 2)
				{
					Write(logger, args[i], args[i + 1]);
				}
			}
			else
			{
				string line;
				while ((line = Console.ReadLine()) != null)
				{
					string[] parts = line.Split(new[] { ' ' }, 2);
					if (parts.Length == 2)
					{
						Write(logger, parts[0], parts[1]);
					}
				}
			}

			// Memory sink events are there at once; file and TCP sinks send their batches when the
			// process exits.
			Console.WriteLine($"memory sink holds {MemorySink.MemoryLogList.Count} event(s): " +
				string.Join(" | ", MemorySink.MemoryLogList.Select(e => $"{e.Level}: {e.RenderMessage()}")));
			return 0;
		}

		private static void Write(ILog logger, string level, string message)
		{
			switch (level.ToLowerInvariant())
			{
				case "verbose": logger.LogVerbose(message); break;
				case "debug": logger.LogDebug(message); break;
				case "information": logger.LogInformation(message); break;
				case "warning": logger.LogWarning(message); break;
				case "error": logger.LogError(message); break;
				case "fatal": logger.LogFatal(message); break;
				default: Console.Error.WriteLine($"unknown level {level}: not written"); return;
			}

			Console.WriteLine($"wrote {level}: {message} (enabled: {logger.IsEnabled})");
		}
	}
}
