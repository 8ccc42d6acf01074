namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Describes a file field value.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We must use the exact names of the properties")]
	public class FileObject
	{
		/// <summary>
		/// Gets or sets the file ID of the file to be saved.
		/// This value may be retrieved by calling <see cref="IFileManager.UploadAsync"/>.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "int", Justification = "We must use the exact names of the properties")]
		public int FileID { get; set; }

		/// <summary>
		/// Gets or sets the identifier of the File field to save the file to.
		/// </summary>
		public int FileFieldArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the file name including extension.
		/// </summary>
		public string FileName { get; set; }
	}
}
