/*
 * Refers to an error by artifact ID and carries its message text.
 */
namespace Relativity.Services.Error
{
    public class ErrorRef
    {
        public ErrorRef()
        {
        }

        public ErrorRef(int artifactID)
        {
            this.ArtifactID = artifactID;
        }

        public int ArtifactID { get; set; }

        public string Message { get; set; }
    }
}
