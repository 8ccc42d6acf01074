namespace Relativity.Services.Interfaces.Document.Models
{
    /// <summary>
    /// Defines the file type of the file contained within a Document object.
    /// </summary>
    public enum DocumentFileType
    {
        /// <summary>
        /// The native file.
        /// </summary>
        Native = 0,

        /// <summary>
        /// The original image.
        /// </summary>
        OriginalImage = 1,

        /// <summary>
        /// The produced image.
        /// </summary>
        ProducedImage = 2,
    }
}
