namespace Relativity.Transfer
{
    using System.Net;

    using Relativity.Services.ServiceProxy;

    /// <summary>Represents integrated security credential.</summary>
    public class IntegratedSecurityCredential : IHttpCredential
    {
        /// <summary>Initializes a new instance of the <see cref="IntegratedSecurityCredential" /> class.</summary>
        public IntegratedSecurityCredential()
        {
        }

        /// <summary>Returns authentication HTTP header.</summary>
        /// <returns>The <see cref="string" />.</returns>
        public string GetAuthenticationHeader()
        {
            // Returns an empty header because authentication comes from the Windows identity
            // through CreateCredentials, not from a header value.
            return string.Empty;
        }

        /// <summary>Creates an instance of network credential.</summary>
        /// <returns>The <see cref="ICredentials" />.</returns>
        public ICredentials CreateCredentials()
        {
            // Uses the identity of the current process or thread.
            return CredentialCache.DefaultCredentials;
        }

        /// <summary>Creates an instance of Relativity service credential.</summary>
        /// <returns>The <see cref="Credentials" />.</returns>
        public Credentials CreateRelativityCredentials()
        {
            return new IntegratedAuthCredentials();
        }

        /// <summary>Creates a copy of the current credential.</summary>
        /// <returns>The <see cref="IHttpCredential" />.</returns>
        public IHttpCredential DeepCopy()
        {
            // This type holds no state, so a new instance is a full copy.
            return new IntegratedSecurityCredential();
        }

        /// <summary>
        /// Refreshes the credentials.
        /// </summary>
        public void RefreshCredentials()
        {
        }
    }
}
