using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// The client certificate method.
    /// </summary>
    [DataContract]
    public class ClientCertificateMethod
    {
        /// <summary>
        /// Gets or sets the name of the Client Certificate method
        /// </summary>
        [DataMember]
        public string Name { get; set; }
        
        /// <summary>
        /// The subject of the certificate.
        /// </summary>
        [DataMember]
        public string Subject { get; set; }

        /// <summary>
        /// Indicates that the switch in the profile of client certificate is on or off.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
