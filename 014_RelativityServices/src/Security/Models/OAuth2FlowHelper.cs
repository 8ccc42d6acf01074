using System;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// OAuth2 Flow helper class.
    /// </summary>
    public static class OAuth2FlowHelper
    {
        /// <summary>
        /// Gets the description of <see cref="OAuth2Flow"/> by <paramref name="description"/>
        /// </summary>
        /// <param name="description">The description</param>
        /// <returns>Returns a <see cref="OAuth2Flow"/> value.</returns>
        public static OAuth2Flow GetOAuth2FlowByDescription(string description)
        {
            // Matching is exact and case-sensitive on these display strings; any other text,
            // including null, throws a general Exception.
            switch (description)
            {
                case "Implicit":
                    return OAuth2Flow.Implicit;
                case "Code":
                    return OAuth2Flow.Code;
                case "Client Credentials":
                    return OAuth2Flow.ClientCredentials;
                case "Resource Owner":
                    return OAuth2Flow.ResourceOwner;
                default:
                    throw new Exception("Invalid OAuth2Flow");
            }
        }
    }
}
