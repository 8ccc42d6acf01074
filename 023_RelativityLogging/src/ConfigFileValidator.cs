/*
 * Reports whether a config path names an existing file in an existing directory, writing a restart
 * notice to InternalLogger whenever it does not.
 */
using Relativity.Logging.Configuration.Sinks;
using Relativity.Logging.Tools;
using System;
using System.IO;

namespace Relativity.Logging
{
	public static class ConfigFileValidator
	{
		private static readonly string _ERROR_CONFIG_NOT_FOUND = "Logging configuration was not found at the ExpectedConfigLocation.\n" +
			" After adding the configuration file, this service must be restarted.";

		public static bool ValidateConfigExists(string configFilePath)
		{
			bool result = false;
			var dir = string.Empty;
			if (!String.IsNullOrEmpty(configFilePath))
			{
				// A bare file name with no directory part gives an empty directory here, so the
				// check fails.
				dir = Path.GetDirectoryName(configFilePath);
			}

			if (!String.IsNullOrEmpty(dir) && Directory.Exists(dir) && File.Exists(configFilePath))
			{
				result = true;
			}

			if (!result)
			{
				InternalLogger.Write(string.Format(_ERROR_CONFIG_NOT_FOUND));
			}

			return result;
		}
	}
}
