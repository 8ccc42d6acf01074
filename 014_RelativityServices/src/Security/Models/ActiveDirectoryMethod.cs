using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Active Directory login method.
    /// </summary>
    [DataContract]
    public class ActiveDirectoryMethod
    {
        /// <summary>
        /// Account name of the user.
        /// </summary>
        [DataMember]
        public string Account { get; set; }

        /// <summary>
        /// Indicates that the Active Directory method is enabled or not.
        /// </summary>
        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
