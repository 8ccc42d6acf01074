using System.Collections.Generic;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Response of the Login Profile SetUp process.
    /// </summary>
    public class LoginProfileSetupResponse
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LoginProfileSetupResponse" /> class.
        /// </summary>
        private LoginProfileSetupResponse(
            bool success,
            List<string> errors)
        {
            // Errors is kept by reference, not copied; a null list passed to Failed stays null.
            this.Success = success;
            this.Errors = errors;
        }

        /// <summary>
        /// Gets a value indicating whether login profile setup was successful
        /// </summary>
        public bool Success { get; private set; }

        /// <summary>
        /// Gets a list of login profile setup errors.
        /// </summary>
        public List<string> Errors { get; private set; }
        
        /// <summary>
        /// Creates a successful response.
        /// </summary>
        public static LoginProfileSetupResponse Successful()
        {
            // A successful response always carries an empty, non-null error list.
            return new LoginProfileSetupResponse(true, new List<string>());
        }

        /// <summary>
        /// Creates a failed response with a colletion of errors.
        /// </summary>
        /// <param name="errors">Collection of errors</param>
        public static LoginProfileSetupResponse Failed(
            List<string> errors)
        {
            return new LoginProfileSetupResponse(false, errors);
        }        
    }
}
