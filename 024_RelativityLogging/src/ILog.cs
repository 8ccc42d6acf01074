using System;

namespace Relativity.Logging
{
    /// <summary>
    /// Logging interface.
    /// </summary>
    public interface ILog
    {

        #region LOGGING METHODS

        /// <summary>
        /// Log a message template with an importance of "Verbose".
        /// </summary>
        /// <param name="messageTemplate">The template that needs logging.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogVerbose(string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log an exception with a message template with an importance of "Verbose".
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        /// <param name="messageTemplate">The template that needs logging with the exception.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogVerbose(Exception exception, string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log a message template with an importance of "Debug".
        /// </summary>
        /// <param name="messageTemplate">The template that needs logging.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogDebug(string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log an exception with a message template with an importance of "Debug".
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        /// <param name="messageTemplate">The template that needs logging with the exception.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogDebug(Exception exception, string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log a message template with an importance of "Information".
        /// </summary>
        /// <param name="messageTemplate">The template that needs logging.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogInformation(string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log an exception with a message template with an importance of "Information".
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        /// <param name="messageTemplate">The template that needs logging with the exception.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogInformation(Exception exception, string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log a message template with an importance of "Warning".
        /// </summary>
        /// <param name="messageTemplate">The template that needs logging.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogWarning(string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log an exception with a message template with an importance of "Warning".
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        /// <param name="messageTemplate">The template that needs logging with the exception.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogWarning(Exception exception, string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log a message template with an importance of "Error".
        /// </summary>
        /// <param name="messageTemplate">The template that needs logging.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogError(string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log an exception with a message template with an importance of "Error".
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        /// <param name="messageTemplate">The template that needs logging with the exception.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogError(Exception exception, string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log a message template with an importance of "Fatal".
        /// </summary>
        /// <param name="messageTemplate">The template that needs logging.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogFatal(string messageTemplate, params object[] propertyValues);

        /// <summary>
        /// Log an exception with a message template with an importance of "Fatal".
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        /// <param name="messageTemplate">The template that needs logging with the exception.</param>
        /// <param name="propertyValues">The parameters to the template.</param>
        void LogFatal(Exception exception, string messageTemplate, params object[] propertyValues);
        #endregion

        /// <summary>
        /// Attach information to logs relating the type being logged.
        /// </summary>
        /// <typeparam name="T">The type that the log is for.</typeparam>
        /// <returns>A log.</returns>
        ILog ForContext<T>();

        /// <summary>
        /// Attach information to logs relating the type being logged.
        /// </summary>
        /// <param name="source">The type that the log is for.</param>
        /// <returns>A log.</returns>
        ILog ForContext(Type source);

        /// <summary>
        /// Attach information to logs relating the type being logged.
        /// </summary>
        /// <param name="propertyName">A name for the type being logged.</param>
        /// <param name="value">The value of the type being logged.</param>
        /// <param name="destructureObjects">Log all of the values of a type.</param>
        /// <returns>A log.</returns>
        ILog ForContext(string propertyName, object value, bool destructureObjects);

        /// <summary>
        /// Pushes a new property on to the LogContext property stack.
        /// </summary>
        /// <param name="propertyName">The name of the property to push.</param>
        /// <param name="obj">The value of the property to push.</param>
        /// <returns>A handle that removes the property when disposed.</returns>
        IDisposable LogContextPushProperty(string propertyName, object obj);

        /// <summary>
        /// If the channel is enabled.
        /// </summary>
        bool IsEnabled { get; }

        /// <summary>
        /// Application of the logger.
        /// </summary>
        string Application { get; }

        /// <summary>
        /// The sub system of the logger.
        /// </summary>
        string SubSystem { get; }

        /// <summary>
        /// The system of the logger.
        /// </summary>
        string System { get; }
    }
}
