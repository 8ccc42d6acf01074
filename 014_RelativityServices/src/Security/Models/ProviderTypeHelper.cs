namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Provides helper method to convert the type of supported
    /// authentication <see cref="ProviderType" />.
    /// </summary>
    public static class ProviderTypeHelper
    {
        /// <summary>
        /// Gets the provider type by description.
        /// </summary>
        /// <param name="description">The description.</param>
        /// <returns></returns>
        public static ProviderType GetProviderTypeByDescription(string description)
        {
            // Matching is exact and case-sensitive; any other text, including null or a different
            // casing such as "password", falls through to ProviderType.None.
            switch (description)
            {
                // These strings must stay identical to the descriptions used when provider types
                // are written out.
                case "Active Directory":
                    return ProviderType.ActiveDirectory;
                case "Client Certificate":
                    return ProviderType.ClientCertificate;
                case "Integrated Authentication":
                    return ProviderType.IntegratedAuthentication;
                case "Password":
                    return ProviderType.Password;
                case "RSA":
                    return ProviderType.RSA;
                case "OpenID Connect":
                    return ProviderType.OpenIDConnect;
                case "SAML2":
                    return ProviderType.SAML2;
                default:
                    return ProviderType.None;
            }
        }
    }
}
