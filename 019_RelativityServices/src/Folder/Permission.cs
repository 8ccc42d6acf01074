/*
 * Holds add, delete, edit and secure flags for a folder.
 */
namespace Relativity.Services.Folder
{
	public class Permission
	{
		public bool add { get; set; }

		public bool delete { get; set; }

		public bool edit { get; set; }

		public bool secure { get; set; }
	}
}
