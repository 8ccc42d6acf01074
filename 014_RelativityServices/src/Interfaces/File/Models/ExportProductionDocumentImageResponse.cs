/*
 * Holds the data for one image of a document in a production, such as its Bates number, file name,
 * location and page. It has no logic of its own.
 */
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.File.Models
{
	public class ExportProductionDocumentImageResponse
	{
        public int DocumentArtifactID { get; set; }
        public int ProductionArtifactID { get; set; }
        public string SourceGuid { get; set; }
        public string BatesNumber { get; set; }
        /// <summary>
        /// Nullable, so a size that was never set stays null instead of reading as zero.
        /// </summary>
        public int? ImageSize { get; set; }
        public string ImageGuid { get; set; }
        public string ImageFileName { get; set; }
        public string Location { get; set; }
        public int PageID { get; set; }
        public int ByteRange { get; set; }
        public int Order { get; set; }
	}
}
