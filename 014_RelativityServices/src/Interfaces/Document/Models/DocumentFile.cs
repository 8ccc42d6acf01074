using System;

namespace Relativity.Services.Interfaces.Document.Models
{
	
	/// <summary>
	/// Document File Information
	/// </summary>
	public class DocumentFile
	{
		/// <summary>
		/// Gets or sets the file GUID
		/// </summary>
		public Guid Guid { get; set; }

		/// <summary>
		/// Gets or sets the file name.
		/// </summary>
		public string Filename { get; set; }

		/// <summary>
		/// Gets or sets the file identifier.
		/// </summary>
		public string Identifier { get; set; }

		/// <summary>
		/// Gets or sets the file order.
		/// </summary>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets the file type.
		/// </summary>
		public DocumentFileType FileType { get; set; }

		/// <summary>
		/// Gets or sets the file size.
		/// </summary>
		public long Size { get; set; }

		/// <summary>
		/// Gets or sets the file rotation.
		/// </summary>
		public DocumentFileRotation Rotation { get; set; }
	}
}
