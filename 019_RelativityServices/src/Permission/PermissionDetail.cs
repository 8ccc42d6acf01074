/*
 * Flat permission entry: an ID, a name and whether it is selected, with no equality overrides.
 */
namespace Relativity.Services.Permission
{
	using System.Diagnostics;

	[DebuggerDisplay("{" + nameof(Name) + "} Is" + nameof(Selected) + ":{" + nameof(Selected) + "}")]
	public class PermissionDetail
	{
		public int PermissionID { get; set; }

		public string Name { get; set; }

		public bool Selected { get; set; }
	}
}
