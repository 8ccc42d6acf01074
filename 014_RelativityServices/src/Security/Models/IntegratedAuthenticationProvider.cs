using System.Runtime.Serialization;
namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Integrated authentication provider.
    /// </summary>
    [DataContract]
    public class IntegratedAuthenticationProvider
    {
        /// <summary>
        /// The provider name.
        /// </summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// Indicates that the switch in the toggle of the integrated authentication provider is on ro off.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
