/*
 * Implements ILog by formatting each message and writing it to the debug output, whatever the
 * level. Every Log* overload calls String.Format(messageTemplate, propertyValues) and then
 * Debug.WriteLine. Because Debug.WriteLine is conditional on DEBUG, these calls are dropped unless
 * this assembly is built with DEBUG defined. The identity properties return empty strings, and
 * IsEnabled is always true.
 */
using System;
using Relativity.Logging;

namespace Relativity.Kepler.Logging
{
	public class OutputWindowLogger : ILog
	{
		/// <summary>
		/// The template must use numeric placeholders. For example, "Loaded {0} items" with 3 gives
		/// "Loaded 3 items". A named placeholder such as "{Count}", or an index past the end of
		/// propertyValues, makes String.Format throw FormatException.
		/// </summary>
		public void LogDebug(string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		/// <summary>
		/// Only the formatted template is written here; the exception argument is not included in
		/// the output.
		/// </summary>
		public void LogDebug(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogError(string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogError(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogFatal(string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogFatal(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogInformation(string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogInformation(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogVerbose(string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogVerbose(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogWarning(string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public void LogWarning(Exception exception, string messageTemplate, params object[] propertyValues)
		{
			System.Diagnostics.Debug.WriteLine(String.Format(messageTemplate, propertyValues));
		}

		public ILog ForContext(Type source)
		{
			throw new NotImplementedException();
		}

		public ILog ForContext(string propertyName, object value, bool destructureObjects)
		{
			throw new NotImplementedException();
		}

		public ILog ForContext<T>()
		{
			throw new NotImplementedException();
		}

		public IDisposable LogContextPushProperty(string propertyName, object obj)
		{
			throw new NotImplementedException();
		}

		// Written explicitly: a member named System would hide the System namespace in this class.
		bool ILog.IsEnabled => true;

		/// <summary>
		/// Application, SubSystem and System each return an empty string, so the log carries no
		/// identity values.
		/// </summary>
		string ILog.Application => string.Empty;

		string ILog.SubSystem => string.Empty;

		string ILog.System => string.Empty;
	}
}
