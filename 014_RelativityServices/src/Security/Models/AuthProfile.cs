using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Relativity.Services.Security.Models
{
    /// <summary>
    /// Contains provider settings for the entire environment/tenant.
    /// </summary>
    [DataContract]
    public class AuthProfile
    {
        /// <summary>
        /// Both lists start empty, so callers can add providers without a null check.
        /// Deserialization through DataContract does not run constructors, so a deserialized
        /// instance may still hold null lists.
        /// </summary>
        public AuthProfile() 
        {
            // Kept in step with SAML2Providers; both collections are created together.
            OpenIdConnectProviders = new List<OpenIDConnectProvider>();
            SAML2Providers = new List<SAML2Provider>();
        }

        /// <summary>
        /// Login profile identifier.
        /// </summary>
        [DataMember]
        public int Id { get; set; }

        /// <summary>
        /// Tenant URL
        /// </summary>
        [DataMember]
        public Uri SiteUri { get; set; }

        /// <summary>
        /// Is this a profile for all events in Relativity.
        /// </summary>
        /// <remarks>
        /// Profiles with IsGlobal == false affect only REST API calls to Login endpoints.
        /// </remarks>
        [DataMember]
        public bool IsGlobal { get; set; }

        /// <summary>
        /// The description of a login profile.
        /// </summary>
        [DataMember]
        public string Description { get; set; }

        /// <summary>
        /// Password encoded in Login Profile. DEPRECATED.
        /// </summary>
        [DataMember]
        public PasswordProvider Password { get; set; }

        /// <summary>
        /// Integrated Authentication.
        /// </summary>
        [DataMember]
        public IntegratedAuthenticationProvider IntegratedAuthentication { get; set; }

        /// <summary>
        /// Active Directory.
        /// </summary>
        [DataMember]
        public ActiveDirectoryProvider ActiveDirectory { get; set; }

        /// <summary>
        /// Client certificate
        /// </summary>
        [DataMember]
        public ClientCertificateProvider ClientCertificate { get; set; }

        /// <summary>
        /// RSA MFA
        /// </summary>
        [DataMember]
        public RSAProvider RSA { get; set; }

        /// <summary>
        /// List of OpenIdConnect providers for login profile.
        /// </summary>
        [DataMember]
        public List<OpenIDConnectProvider> OpenIdConnectProviders { get; set; }

		/// <summary>
		/// List of SAML providers for login prorfile.
		/// </summary>
		[DataMember]
		public List<SAML2Provider> SAML2Providers { get; set; }
	}
}
