/*
 * Serializable pair of a property name and its error message.
 */
using System;

namespace Relativity.Services.Exceptions
{
	[Serializable]
    public class ValidationError
    {
        public string PropertyName { get; set; }

        public string ErrorMessage { get; set; }
    }
}
