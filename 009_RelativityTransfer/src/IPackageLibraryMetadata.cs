namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the basic immutable contract of a package library.
	/// </summary>
	public interface IPackageLibraryMetadata
	{
		///<summary>
		/// The unique id of the package configuration this object wraps.
		///</summary>
		string Id { get; }

		///<summary>
		/// The friendly name of the package configuration this object wraps.
		///</summary>
		string DisplayName { get; }

		/// <summary>
		///  The optional description of the package configuration this object wraps.
		/// </summary>
		string Description { get; }

		/// <summary>
		/// The unique name of the package configuration this object wraps.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// The version of the package configuration this object wraps.
		/// </summary>
		string Version { get; }

		/// <summary>
		/// Defines the package library type.
		/// </summary>
		WellKnownPackageLibrary PackageLibrary { get; }
	}
}
