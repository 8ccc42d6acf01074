/*
 * Builds the multi-line text that the internal loggers write, one labelled line per options field,
 * with "null" standing in for any missing value or a missing options object.
 */
using System.Runtime.CompilerServices;
using System.Text;

namespace Relativity.Logging.Tools
{
	internal class InternalLoggingConstants
	{
		internal const string NULL = "null";

		internal const string KCURA = "kCura";
		internal const string SYSTEM_NOT_SET = "System Not Set";

		/// <summary>
		/// Filled with the system name to form an event-log source, e.g. system Billing gives
		/// Logging_Billing.
		/// </summary>
		internal const string INTERNAL_LOGGING_SOURCE = "Logging_{0}";
		internal const string EXTERNAL_LOGGING_SOURCE = "External_Logging_{0}";
		internal const string SYSTEM = @"System: {0}";
		internal const string SUB_SYSTEM = @"SubSystem: {0}";
		internal const string APPLICATION = @"Application: {0}";
		internal const string EXPECTEDCONFIGLOCATION = @"ExpectedConfigLocation: {0}";
		internal const string MESSAGE = @"Message: {0}";
		internal const string EXTERNAL_SOURCE = @"A source external to the logging framework has raised an event.";

		/// <summary>
		/// With options null and message "x" this gives five lines: System: null, SubSystem: null,
		/// Application: null, ExpectedConfigLocation: null and Message: x.
		/// </summary>
		internal static string DecoratedWrite(string message, LoggerOptions options)
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine(string.Format(SYSTEM, (options?.System ?? NULL)));
			sb.AppendLine(string.Format(SUB_SYSTEM, (options?.SubSystem ?? NULL)));
			sb.AppendLine(string.Format(APPLICATION, (options?.Application ?? NULL)));
			sb.AppendLine(string.Format(EXPECTEDCONFIGLOCATION, (options?.ConfigurationFileLocation ?? NULL)));
			sb.AppendLine(string.Format(MESSAGE, message ?? NULL));
			return sb.ToString();
		}

		/// <summary>
		/// Differs from DecoratedWrite by a leading line marking the event as external and by
		/// leaving out the configuration location.
		/// </summary>
		internal static string DecoratedWriteExternal(string message, LoggerOptions options)
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine(EXTERNAL_SOURCE);
			sb.AppendLine(string.Format(SYSTEM, (options?.System ?? NULL)));
			sb.AppendLine(string.Format(SUB_SYSTEM, (options?.SubSystem ?? NULL)));
			sb.AppendLine(string.Format(APPLICATION, (options?.Application ?? NULL)));
			sb.AppendLine(string.Format(MESSAGE, message ?? NULL));
			return sb.ToString();
		}
	}
}
