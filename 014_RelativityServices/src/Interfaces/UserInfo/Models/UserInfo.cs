using System;

namespace Relativity.Services.Interfaces.UserInfo.Models
{
	/// <summary>
	/// Represents basic information about a user.
	/// </summary>
	public class UserInfo
    {
		/// <summary>
		/// Gets or sets the Artifact ID.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the Full Name of User.
		/// </summary>
		public string FullName { get; set; }

		/// <summary>
		/// Gets or sets Email Id.
		/// </summary>
		public string Email { get; set; }

		/// <summary>
		/// Gets or sets the last login date.
		/// </summary>
		public DateTime? LastLoginDate { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether RelativityAccess.
		/// </summary>
		public bool RelativityAccess { get; set; }
    }
}
