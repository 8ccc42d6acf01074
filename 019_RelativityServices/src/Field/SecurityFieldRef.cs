using Relativity.Kepler.Services;

namespace Relativity.Services.Field
{
	/// <summary>
	/// Hiding Name with new only changes access through a SecurityFieldRef; code holding the object
	/// as FieldRef still reads and writes the base Name.
	/// </summary>
	public class SecurityFieldRef : FieldRef
	{
		public const string SECURITY_FIELD_NAME = "Security";

		/// <summary>
		/// The readonly Name Property overrides the public Name so it can be serialized in the Kepler JSON representation.  Serialization of the Security Field
		/// should always have the hardcoded Name value
		/// </summary>
		public new string Name => SECURITY_FIELD_NAME;
	}
}
