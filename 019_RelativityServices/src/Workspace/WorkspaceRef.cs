/*
 * Refers to a workspace by artifact ID; neither constructor sets Name.
 */
namespace Relativity.Services.Workspace
{
	public class WorkspaceRef
	{
		public WorkspaceRef()
		{
		}

		public WorkspaceRef(int artifactID)
		{
			this.ArtifactID = artifactID;
		}

		public int ArtifactID { get; set; }

		public string Name { get; set; }
	}
}
