/*
 * Takes every logging call and does nothing with it, so code can log without checking whether a
 * log exists.
 */
namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// A transfer log that writes nothing, used where a caller gives no log.
	/// </summary>
	public sealed class NullTransferLog : ITransferLog
	{
		/// <summary>
		/// This value is only stored. No method here checks it, so setting it to true still writes
		/// nothing.
		/// </summary>
		public bool IsEnabled { get; set; }

		/// <summary>
		/// There is nothing to release, so any number of Dispose calls does no harm.
		/// </summary>
		public void Dispose()
		{
		}

		/// <summary>
		/// Every Log method drops its template, its exception and its property values, including a
		/// LogRedaction passed as the last value, and none of them throws.
		/// </summary>
		public void LogVerbose(string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogVerbose(Exception exception, string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogDebug(string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogDebug(Exception exception, string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogInformation(string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogInformation(Exception exception, string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogWarning(string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogWarning(Exception exception, string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogError(string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogError(Exception exception, string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogFatal(string messageTemplate, params object[] propertyValues)
		{
		}

		public void LogFatal(Exception exception, string messageTemplate, params object[] propertyValues)
		{
		}
	}
}
