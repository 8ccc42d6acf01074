namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Defines a logging interface that is used by the driver to store and manage log events.
	/// </summary>
	/// <remarks>
	/// Logging providers can either use all of the log methods or a single method to do the logging. It is up to the consumer if he likes using all or a single one.
	/// </remarks>
	public interface ITransferLog : IDisposable
	{
		/// <summary>
		/// Gets and sets a flag to control whether the logging infrastructure should actually log something.
		/// </summary>
		bool IsEnabled { get; set; }

		/// <summary>
		/// Represents a verbose log event.
		/// </summary>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogVerbose(string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a verbose log event.
		/// </summary>
		/// <param name="exception">
		/// The exception that should be logged.
		/// </param>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogVerbose(Exception exception, string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a debug log event.
		/// </summary>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogDebug(string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a debug log event.
		/// </summary>
		/// <param name="exception">
		/// The exception that should be logged.
		/// </param>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogDebug(Exception exception, string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents an information log event.
		/// </summary>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogInformation(string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents an information log event.
		/// </summary>
		/// <param name="exception">
		/// The exception that should be logged.
		/// </param>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogInformation(Exception exception, string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a warning log event.
		/// </summary>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogWarning(string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a warning log event.
		/// </summary>
		/// <param name="exception">
		/// The exception that should be logged.
		/// </param>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogWarning(Exception exception, string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents an error log event.
		/// </summary>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogError(string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents an error log event.
		/// </summary>
		/// <param name="exception">
		/// The exception that should be logged.
		/// </param>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogError(Exception exception, string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a fatal log event.
		/// </summary>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogFatal(string messageTemplate, params object[] propertyValues);

		/// <summary>
		/// Represents a fatal log event.
		/// </summary>
		/// <param name="exception">
		/// The exception that should be logged.
		/// </param>
		/// <param name="messageTemplate">
		/// The message template.
		/// </param>
		/// <param name="propertyValues">
		/// The list of properties which can be used in the message template.
		/// </param>
		void LogFatal(Exception exception, string messageTemplate, params object[] propertyValues);
	}
}
