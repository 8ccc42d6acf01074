using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Active Directory provider.
    /// </summary>
    [DataContract]
    public class ActiveDirectoryProvider
    {
        /// <summary>
        /// The provider name.
        /// </summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// Indicates that the Active Directory provider is enabled or not.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
