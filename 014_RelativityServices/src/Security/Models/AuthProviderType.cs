using System.Runtime.Serialization;
namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Describes a single authorization provider.
    /// </summary>
    [DataContract]
    public class AuthProviderType
    {
        /// <summary>
        /// Identifying name.
        /// </summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// Whether the provider is installed as an application and is available for use.
        /// </summary>
        [DataMember]
        public ProtocolType Type { get; set; }

        /// <summary>
        /// Description.
        /// </summary>
        [DataMember]
        public string Description { get; set; }

        /// <summary>
        /// Whether the provider is enabled in the login profile.
        /// If provider is disabled then given user cannot login using the provider.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }

}
