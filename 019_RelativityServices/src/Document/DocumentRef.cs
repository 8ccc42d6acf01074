/*
 * Refers to a document by artifact ID, identifier or both; any member a constructor does not take
 * keeps its default, 0 or null.
 */
namespace Relativity.Services.Document
{
    using Relativity.Kepler.Services;

    public class DocumentRef
    {
        public DocumentRef()
        {
        }

        public DocumentRef(int artifactID)
        {
            this.ArtifactID = artifactID;
        }

        public DocumentRef(int artifactID, string identifier)
        {
            this.ArtifactID = artifactID;
            this.Identifier = identifier;
        }

        public DocumentRef(string identifier)
        {
            this.Identifier = identifier;
        }

        public int ArtifactID { get; set; }

        public string Identifier { get; set; }
    }
}
