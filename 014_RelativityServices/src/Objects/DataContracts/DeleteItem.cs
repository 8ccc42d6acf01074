namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Represents a single item that will be deleted in process of mass delete.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class DeleteItem
	{
		/// <summary>
		/// Gets or sets name of the type of object that will be deleted.
		/// </summary>
		public string ObjectTypeName { get; set; }

		/// <summary>
		/// Gets or sets type of action that will be performed on object.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "action", Justification = "Although the localized versions of this identifier will contain words which are reserved keywords in languages other than English, we want to keep the identifier named this way.")]
		public string Action { get; set; }

		/// <summary>
		/// Gets or sets the total number of objects that will be deleted.
		/// </summary>
		public int Count { get; set; }

		/// <summary>
		/// Gets or sets the name of the connection to which we are deleting the objects. Primarily used for Keepers.
		/// </summary>
		public string Connection { get; set; }
	}
}
