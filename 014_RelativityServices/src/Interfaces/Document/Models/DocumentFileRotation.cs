namespace Relativity.Services.Interfaces.Document.Models
{
    /// <summary>
    /// Defines the rotation degrees of the file contained within a Document object.
    /// </summary>
    public enum DocumentFileRotation
    {
        /// <summary>
        /// Zero means no rotation was set; an actual zero-degree rotation is the separate value 1.
        /// </summary>
        NotSet = 0,
        ZeroDegrees = 1,
        NinentyDegrees = 2,
        OneHundredEightyDegrees = 3,
        TwoHundredSeventyDegrees = 4
    }
}
