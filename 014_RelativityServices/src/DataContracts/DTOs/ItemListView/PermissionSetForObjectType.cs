/*
 * Holds per-action permission flags; each is nullable, so null stays distinct from an explicit
 * false.
 */
namespace Relativity.Services.DataContracts.DTOs.ItemListView
{
	public class PermissionSetForObjectType
	{
		public bool? View { get; set; }

		public bool? Edit { get; set; }

		public bool? Delete { get; set; }

		public bool? Secure { get; set; }

		public bool? Add { get; set; }
	}
}
