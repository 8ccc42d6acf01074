/*
 * Writes a notice that logging is disabled to the internal log and then always throws, so it never
 * returns a configuration.
 */
using System;

using Relativity.Logging.Tools;

namespace Relativity.Logging.Configuration.ConfigReaders
{
	public class NullReader : IReadConfiguration
	{
		private static readonly string _NO_CONFIGURATION = "Logging configuration could not be determined. Logging is disabled.";

		public LogConfiguration ReadConfiguation()
		{
			InternalLogger.Write(_NO_CONFIGURATION);
			throw new Exception();
		}
	}
}
