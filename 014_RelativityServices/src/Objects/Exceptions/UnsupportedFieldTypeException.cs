/*
 * Declares a field-type validation exception marked with HTTP 400 Bad Request, holding no state of
 * its own.
 */
namespace Relativity.Services.Objects.Exceptions
{
    using Relativity.Services.Exceptions;

    using System;
    using System.Net;
    using System.Runtime.Serialization;

    /// <summary>
    /// Serializable depends on the info/context constructor below so that the exception can be
    /// rebuilt after serialization.
    /// </summary>
    [Serializable]
    [FaultCode(HttpStatusCode.BadRequest)]
    public class UnsupportedFieldTypeException : ValidationException
    {
        public UnsupportedFieldTypeException()
        {
        }

        public UnsupportedFieldTypeException(string message) : base(message)
        {
        }

        public UnsupportedFieldTypeException(string message, Exception innerException) : base(message, innerException)
        {
        }

        public UnsupportedFieldTypeException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
