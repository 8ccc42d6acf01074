/*
 * Holds the outcome of an email check as two string sets: addresses judged valid and addresses
 * judged invalid.
 */
using System.Collections.Generic;
using System.Dynamic;

namespace Relativity.Services.EmailValidation.Models
{
    public class EmailValidationResponseObject
    {
        public HashSet<string> ValidEmails { get; } = null;
        public HashSet<string> InvalidEmails { get; } = null;

        /// <summary>
        /// Stores the given sets as passed, with no copying or null check, so a null argument stays
        /// null.
        /// </summary>
        public EmailValidationResponseObject(HashSet<string> validEmails, HashSet<string> invalidEmails)
        {
            this.ValidEmails = validEmails;
            this.InvalidEmails = invalidEmails;
        }
    }
}
