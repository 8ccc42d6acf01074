/*
 * Describes one stored file: its ID, owning object artifact ID, name, location and size held in an
 * int.
 */
namespace Relativity.Services.FileField.Models
{
	public class DynamicFileResponse
	{
		public int FileID { get; set; }

		public int ObjectArtifactID { get; set; }

		public string FileName { get; set; }

		public string Location { get; set; }

		public int Size { get; set; }
	}
}
