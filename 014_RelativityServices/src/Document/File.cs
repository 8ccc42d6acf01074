/*
 * Describes one stored file of a document. It extends FileRef with order, type, rotation,
 * identifier, location and repository details, plus a size that may be null when unknown.
 */
using Relativity.Services.Field;

namespace Relativity.Services.Document
{
	public class File : Relativity.Services.Files.FileRef
	{
		public string Guid { get; set; }
		public int Order { get; set; }
		public int Type { get; set; }
		public int DocumentArtifactID { get; set; }
		public int Rotation { get; set; }
		public string Identifier { get; set; }
		public string Location { get; set; }
		public bool InRepository { get; set; }
		public long? Size { get; set; }
		public string Details { get; set; }
	}
}
