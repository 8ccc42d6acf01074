using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Configuration data for OpenIdConnect login method.
    /// </summary>
    [DataContract]
    public class OpenIdConnectMethod
    {
        /// <summary>
        /// Name of an OpenID provider.
        /// </summary>
        [DataMember]
        public string ProviderName { get; set; }
        /// <summary>
        /// Claim value that identifies a user from external provider.
        /// </summary>
        [DataMember]
        public string Subject { get; set; }
        /// <summary>
        /// Indicates that the OpenIdConnect provider is enabled or not.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
