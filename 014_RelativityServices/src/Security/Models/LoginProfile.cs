using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Login profile data for a user.
    /// </summary>
    [DataContract]
    public class LoginProfile
    {
        /// <summary>
        /// Method lists start empty so a profile with no external providers serializes as empty
        /// lists rather than nulls when built in code.
        /// </summary>
        public LoginProfile() 
        {
            OpenIdConnectMethods = new List<OpenIdConnectMethod>();
            SAML2Methods = new List<SAML2Method>();
        }
    
        /// <summary>
        /// Id of a user.
        /// </summary>
        [DataMember]
        public int UserId { get; set; }
        /// <summary>
        /// Configuration data for password login method.
        /// </summary>
        [DataMember]
        public PasswordMethod Password { get; set; }
        /// <summary>
        /// Configuration data for Integrated Authentication login method.
        /// </summary>
        [DataMember]
        public IntegratedAuthenticationMethod IntegratedAuthentication { get; set; }
        /// <summary>
        /// Configuration data for Active Directory login method.
        /// </summary>
        [DataMember]
        public ActiveDirectoryMethod ActiveDirectory { get; set; }
        /// <summary>
        /// Configuration data for Client Certificate method.
        /// </summary>
        [DataMember]
        public ClientCertificateMethod ClientCertificate { get; set; }
        /// <summary>
        /// Configuration data for RSA login method.
        /// </summary>
        [DataMember]
        public RSAMethod RSA { get; set; }
        /// <summary>
        /// Configuration data for OpenIDConnect external providers.
        /// </summary>
        [DataMember]
        public List<OpenIdConnectMethod> OpenIdConnectMethods { get; set; }
        /// <summary>
        /// Configuration data for SAML2 external providers.
        /// </summary>
        [DataMember]
        public List<SAML2Method> SAML2Methods { get; set; }
    }
}
