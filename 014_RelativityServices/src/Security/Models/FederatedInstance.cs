using Relativity.Services.Security;
using System;
using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Instance info provided by peer instances.
    /// </summary>
    [DataContract]
    public class FederatedInstance
    {
        /// <summary>
        /// Name of a tenant.
        /// </summary>
        [DataMember]
        public string Name { get; set; }
        /// <summary>
        /// A URL of a peer instance. This is a traditional Relativity URL.
        /// </summary>
        [DataMember]
        public Uri InstanceUrl { get; set; }
    }
}
