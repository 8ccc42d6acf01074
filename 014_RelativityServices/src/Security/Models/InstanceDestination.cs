using System;
using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Instance name and a URL to possibly obtain an external login profile with other details.
    /// </summary>
    [DataContract]
    public class InstanceDestination
    {
        /// <summary>
        /// Name if the tenant.
        /// </summary>
        [DataMember]
        public string Name { get; set; }
        /// <summary>
        /// Flag informing whether this instance is currently configured as a home (federation management) instance.
        /// </summary>
        [DataMember]
        public bool IsHome { get; set; }

        /// <summary>
        /// A URL of peer instance, possibly to obtain more instance details.
        /// </summary>
        [DataMember]
        public Uri InstanceUri { get; set; }
    }
}
