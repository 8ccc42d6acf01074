/*
 * A full user record that extends UserRef's ArtifactID and Name with first and last names, list
 * page length, a filter flag and a creation date. Both constructors defer to the matching UserRef
 * constructor.
 */
namespace Relativity.Services.User
{
	using System;
	using System.Diagnostics.CodeAnalysis;

	using Relativity.Kepler.Services;

	#region User

	/// <exclude/>
	public class User : UserRef
	{
		public User()
			: base()
		{			
		}

        public User(int artifactID)
			: base(artifactID)
		{
		}

		public string FirstName { get; set; }

		public string LastName { get; set; }

		public int ItemListPageLength { get; set; }

		public bool ShowFilters { get; set; }

		public DateTime CreatedOn { get; set; }
	}

	#endregion

}
