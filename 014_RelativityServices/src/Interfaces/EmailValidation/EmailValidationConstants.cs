namespace Relativity.Services.Interfaces.EmailValidation
{
    /// <summary>
    /// Provides constants for the Email Validation Service
    /// </summary>
    public class EmailValidationConstants
    {
        /// <summary>
        /// These internal values are visible only inside this assembly; SERVICE_ROUTE repeats
        /// BASE_SERVICE_ROUTE publicly, so a route change must update both.
        /// </summary>
        internal const string SERVICE_MODULE_NAME = "EmailValidation Module";
        internal const string SERVICE_NAME = "EmailValidation Manager";
        internal const string BASE_SERVICE_ROUTE = "emailvalidation";

        /// <summary>
        /// The object manager module prefix.
        /// </summary>
        public const string MODULE_PREFIX = "Relativity.EmailValidation";

        /// <summary>
        /// The service route.
        /// </summary>
        public const string SERVICE_ROUTE = "emailvalidation";
    }
}
