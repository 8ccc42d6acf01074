using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// The client certificate provider.
    /// </summary>
    [DataContract]
    public class ClientCertificateProvider
    {
        /// <summary>
        /// The name of the client certificate provider.
        /// </summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// The description of the client certificate provider.
        /// </summary>
        [DataMember]
        public string Description { get; set; }
        
        /// <summary>
        /// Indicates that the switch in the toggle of the client certificate is on ro off.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }

        /// <summary>
        /// Indicates that the client certificate is displayed on the login page.
        /// </summary>
        [DataMember]
        public bool DisplayOnLoginPage { get; set; }

        /// <summary>
        /// The caption for the client certificate when it is displayed on login page.
        /// </summary>
        [DataMember]
        public string Caption { get; set; }
    }
}
