/*
 * Holds two flags about overriding inherited security and editing it.
 */
namespace Relativity.Services.Field
{
	public class SecurityFieldValue
	{
		public bool OverwriteInheritedSecurity { get; set; }

		public bool UserCanEditSecurity { get; set; }
	}
}
