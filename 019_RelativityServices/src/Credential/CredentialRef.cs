namespace Relativity.Services.Credential
{
    /// <summary>
    /// Represents a Credential Ref object
    /// </summary>
    public class CredentialRef
    {
        /// <summary>
        /// Initializes a new instance of the CredentialRef class
        /// </summary>
        public CredentialRef()
        {
        }

        /// <summary>
        /// Initializes a new instance of the CredentialRef class
        /// </summary>
        /// <param name="artifactID">The credential ArtifactID</param>
        public CredentialRef(int artifactID)
        {
            // Only ArtifactID is set; Name stays null.
            this.ArtifactID = artifactID;
        }

        /// <summary>
        /// Gets or sets the artifact ID
        /// </summary>
        public int ArtifactID { get; set; }

        /// <summary>
        /// Gets or sets the name
        /// </summary>
        public string Name { get; set; }
    }
}
