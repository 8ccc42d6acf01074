namespace Relativity.Services.Interfaces.File.Models
{
	/// <summary>
	/// This class is the result returned when you call <see cref="Interfaces.File.IFilePublicKeyModule.GetImagesAsync" />.
	/// </summary>
	public class DocumentImageResponse
	{
		/// <summary>
		/// Gets or sets the file ID.
		/// </summary>
		/// <value>
		/// The file ID.
		/// </value>
		public int FileID { get; set; }

		/// <summary>
		/// Gets or sets the name of the file.
		/// </summary>
		/// <value>
		/// The name of the file.
		/// </value>
		public string FileName { get; set; }

		/// <summary>
		/// Gets or sets the document artifact ID.
		/// </summary>
		/// <value>
		/// The document artifact ID.
		/// </value>
		public int DocumentArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the GUID.
		/// </summary>
		/// <value>
		/// The GUID.
		/// </value>
		public string Guid { get; set; }

		/// <summary>
		/// Gets or sets the identifier.
		/// </summary>
		/// <value>
		/// The identifier.
		/// </value>
		public string Identifier { get; set; }

		/// <summary>
		/// Gets or sets the location.
		/// </summary>
		/// <value>
		/// The location.
		/// </value>
		public string Location { get; set; }

		/// <summary>
		/// Gets or sets the order.
		/// </summary>
		/// <value>
		/// The order.
		/// </value>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets the rotation.
		/// </summary>
		/// <value>
		/// The rotation.
		/// </value>
		public int Rotation { get; set; }

		/// <summary>
		/// Gets or sets the type.
		/// </summary>
		/// <value>
		/// The type.
		/// </value>
		public int Type { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether [in repository].
		/// </summary>
		/// <value>
		/// <c>true</c> if [in repository]; otherwise, <c>false</c>.
		/// </value>
		public bool InRepository { get; set; }

		/// <summary>
		/// Gets or sets the size.
		/// </summary>
		/// <value>
		/// The size.
		/// </value>
		public int Size { get; set; }

		/// <summary>
		/// Gets or sets the details.
		/// </summary>
		/// <value>
		/// The details.
		/// </value>
		public string Details { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether this <see cref="DocumentImageResponse" /> is billable.
		/// </summary>
		/// <value>
		///   <c>true</c> if billable; otherwise, <c>false</c>.
		/// </value>
		public bool Billable { get; set; }

		/// <summary>
		/// Gets or sets the page ID.
		/// </summary>
		/// <value>
		/// The page ID.
		/// </value>
		public int PageID { get; set; }

		/// <summary>
		/// Gets or sets the byte range.
		/// </summary>
		/// <value>
		/// The byte range.
		/// </value>
		public int ByteRange { get; set; }
	}
}
