/*
 * A reference to a user by ArtifactID and Name. The saved-search constructors create it empty as
 * the default Owner.
 */
namespace Relativity.Services.User
{
	using System.Diagnostics.CodeAnalysis;

	using Relativity.Kepler.Services;

	#region User
	/// <exclude/>
	public class UserRef
	{
		public UserRef()
		{			
		}

		public UserRef(int artifactID)
		{
		    ArtifactID = artifactID;
		}

        public int ArtifactID { get; set; }

		public string Name { get; set; }
	}

	#endregion
}
