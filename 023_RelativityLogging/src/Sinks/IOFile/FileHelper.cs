/*
 * Resolves the log folder by expanding environment variables in the configured location. It also
 * forms a base name from that folder plus the system name.
 */
using System;
using System.IO;
using Relativity.Logging.Configuration;

namespace Relativity.Logging.Sinks.IOFile
{
	public class FileHelper
	{
		public string BasePath { get; private set; }

		public string BaseFileName { get; private set; }

		public FileHelper(FileSinkConfig config, LoggerOptions options)
		{
			BasePath = Environment.ExpandEnvironmentVariables(config.LogFileLocation);
			// SharedFileSink uses this base name to name its cross-process lock, and uses BasePath
			// as the folder for the log files.
			BaseFileName = Path.Combine(BasePath, options.System);
		}
	}
}
