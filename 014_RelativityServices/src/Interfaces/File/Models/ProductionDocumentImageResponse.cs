/*
 * Holds the data for one produced image of a document. It matches
 * ExportProductionDocumentImageResponse, but lacks ProductionArtifactID and Order and adds
 * NativeIdentifier.
 */
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.File.Models
{
	public class ProductionDocumentImageResponse
	{
        public int DocumentArtifactID { get; set; }
        public string SourceGuid { get; set; }
        public string BatesNumber { get; set; }
        /// <summary>
        /// Nullable, so a size that was never set stays null instead of zero.
        /// </summary>
        public int? ImageSize { get; set; }
        public string ImageGuid { get; set; }
        public string ImageFileName { get; set; }
        public string Location { get; set; }
        public int PageID { get; set; }
        public int ByteRange { get; set; }
        public string NativeIdentifier { get; set; }
	}
}
