namespace Relativity.Services.Credential
{
    using System;
    using System.Collections.Generic;

    using Relativity.Services.Choice;
    using Relativity.Services.User;

    /// <summary>
    /// Represents a Credential object
    /// </summary>
    public class Credential : CredentialRef
    {
        /// <summary>
        /// Gets or sets the secret values for the credential, only the Key can be used for serialization/deserialization
        /// </summary>
        public Dictionary<string, string> SecretValues { get; set; }
        
        /// <summary>
        /// Gets or sets the credential's secret ID, representative of the long-term keystore
        /// </summary>
        public string SecretID { get; set; }
        
        /// <summary>
        /// Gets or sets the parent credential
        /// </summary>
        public CredentialRef ParentCredential { get; set; }
        
        /// <summary>
        /// Gets or sets the credential type
        /// </summary>
        public ChoiceRef CredentialType { get; set; }

        /// <summary>
        /// Gets or sets the System Created By
        /// </summary>
        public UserRef SystemCreatedBy { get; set; }

        /// <summary>
        /// Gets or sets the System Created On
        /// </summary>
        public DateTime SystemCreatedOn { get; set; }

        /// <summary>
        /// Gets or sets the System Last Modified By
        /// </summary>
        public UserRef SystemLastModifiedBy { get; set; }

        /// <summary>
        /// Gets or sets the System Last Modified On
        /// </summary>
        public DateTime SystemLastModifiedOn { get; set; }

        /// <summary>
        /// Gets or sets the keywords for the credential
        /// </summary>
        public string Keywords { get; set; }

        /// <summary>
        /// Gets or sets the notes on the credential
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// Initializes a new instance of the Credential class
        /// </summary>
        public Credential()
        {
            // CredentialType and ParentCredential start as empty references, so a new credential
            // never holds null for them; a credential without a parent carries a ParentCredential
            // whose ArtifactID is 0.
            this.CredentialType = new ChoiceRef();
            this.ParentCredential = new CredentialRef();
        }
    }
}
