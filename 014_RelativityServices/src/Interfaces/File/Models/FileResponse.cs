/*
 * Holds the data for one file linked to a document: its name, identifiers, storage location,
 * order, rotation, type and size.
 */
using System;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.File.Models
{
	public class FileResponse
	{
		public int DocumentArtifactID { get; set; }
		public string Filename { get; set; }
		public string Guid { get; set; }
		public string Identifier { get; set; }
		public string Location { get; set; }
		public int Order { get; set; }
		/// <summary>
		/// Rotation and Type are plain integers, so their meaning is not checked by this class.
		/// </summary>
		public int Rotation { get; set; }
		public int Type { get; set; }
		public bool InRepository { get; set; }
		public long Size { get; set; }
		public string Details { get; set; }
		public bool Billable { get; set; }
	}
}
