/*
 * Refers to a group by artifact ID and name; the ID constructor leaves Name null.
 */
namespace Relativity.Services.Group
{
    public class GroupRef
    {
        public GroupRef()
        {
        }

        public GroupRef(int artifactID)
        {
            ArtifactID = artifactID;
        }

        public int ArtifactID { get; set; }

        public string Name { get; set; }
    }
}
