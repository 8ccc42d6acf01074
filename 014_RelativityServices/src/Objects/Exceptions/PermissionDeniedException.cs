/*
 * Declares a ValidationException subtype marked Forbidden (HTTP 403) rather than Bad Request. Its
 * constructors add no state and only forward to the base.
 */
namespace Relativity.Services.Objects.Exceptions
{
    using Relativity.Services.Exceptions;

    using System;
    using System.Net;
    using System.Runtime.Serialization;

    /// <summary>
    /// FaultCode pairs this type with 403, while the other exceptions here carry 400.
    /// </summary>
    [Serializable]
    [FaultCode(HttpStatusCode.Forbidden)]
    public class PermissionDeniedException : ValidationException
    {
        public PermissionDeniedException()
        {
        }

        public PermissionDeniedException(string message) : base(message)
        {
        }

        public PermissionDeniedException(string message, Exception innerException) : base(message, innerException)
        {
        }

        public PermissionDeniedException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
