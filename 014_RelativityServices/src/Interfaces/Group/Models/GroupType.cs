namespace Relativity.Services.Interfaces.Group.Models
{
	/// <summary>
	/// Describes the group types
	/// </summary>
	public enum GroupType
	{
		/// <summary>
		/// The group is a system admin group which contains all system admins.
		/// </summary>
		SystemAdmin = 1,

		/// <summary>
		/// A system group that is readonly and contains all the non system admins.
		/// </summary>
		SystemGroup = 2,

		/// <summary>
		/// A readonly group that contains everyone.
		/// </summary>
		Everyone = 3
	}
}
