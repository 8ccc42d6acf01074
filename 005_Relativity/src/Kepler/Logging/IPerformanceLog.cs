/*
 * Declares a performance logging contract with one information-level write method plus overloads
 * that attach context.
 */
using System;

namespace Relativity.Kepler.Logging
{
    public interface IPerformanceLog
    {
        void LogInformation(string messageTemplate, params object[] propertyValues);
        /// <summary>
        /// Each ForContext overload returns another IPerformanceLog, so context calls can chain
        /// before logging.
        /// </summary>
        IPerformanceLog ForContext<T>();
        IPerformanceLog ForContext(Type source);
        IPerformanceLog ForContext(string propertyName, object value, bool destructureObjects);
        IDisposable LogContextPushProperty(string propertyName, object obj);
        bool IsPerformanceEnabled();

    }
}
