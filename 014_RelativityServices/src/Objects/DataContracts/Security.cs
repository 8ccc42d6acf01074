namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents security information if field type is Security.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class Security
	{
		/// <summary>
		/// Gets or sets a value indicating whether inherits and overrides view security (true) on the Security field, or inherits view security (false).
		/// </summary>
		public bool OverwriteInheritedSecurity { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether saves each unique security permission value found in the field. If not set to true, then only the view permissions found on the Security field are persisted.
		/// </summary>
		public bool UserCanEditSecurity { get; set; }
	}
}
