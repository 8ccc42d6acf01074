/*
 * Declares a web service contract, marked for a private audience, that posts one string of email
 * addresses and returns an EmailValidationResponseObject.
 */
namespace Relativity.Services.Interfaces.EmailValidation
{
    using Relativity.Kepler.Services;
    using Relativity.Services.EmailValidation.Models;
    using System;
    using System.Threading.Tasks;

    [WebService("EmailValidation Manager")]
    [ServiceAudience(Audience.Private)]
    [RoutePrefix("emailvalidation")]
    public interface IEmailValidationManager : IDisposable
    {
        /// <summary>
        /// All addresses travel in a single string, not a collection, posted to
        /// emailvalidation/verifyEmails.
        /// </summary>
        [HttpPost]
        [Route("verifyEmails")]
        Task<EmailValidationResponseObject> VerifyEmails(string emailList);
    }
}
