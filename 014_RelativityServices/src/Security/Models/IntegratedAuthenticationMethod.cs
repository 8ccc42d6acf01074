using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Integrated authentication method.
    /// </summary>
    [DataContract]
    public class IntegratedAuthenticationMethod
    {
        /// <summary>
        /// Account name, normally in form: DOMAIN\name
        /// </summary>
        [DataMember]
        public string Account { get; set; }
        
        /// <summary>
        /// Indicates that the switch in the profile of Windows Integrated is on or off.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
