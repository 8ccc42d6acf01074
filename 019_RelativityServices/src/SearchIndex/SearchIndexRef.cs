/*
 * A reference to a search index by ArtifactID and Name. The parameterless form leaves ArtifactID
 * at 0, and that is the form the saved-search constructors create.
 */
namespace Relativity.Services.SearchIndex
{
	using System.Diagnostics.CodeAnalysis;

	using Kepler;
	using Kepler.Services;

	#region SearchIndex
	/// <exclude/>
	public class SearchIndexRef
	{
		public SearchIndexRef()
		{
		}

		public SearchIndexRef(int artifactID)
		{
		    ArtifactID = artifactID;
		}

        public int ArtifactID { get; set; }

		public string Name { get; set; }
	}

	#endregion
}
