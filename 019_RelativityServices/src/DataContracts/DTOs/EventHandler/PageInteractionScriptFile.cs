namespace Relativity.Services.DataContracts.DTOs.EventHandler
{
    using System;

    /// <summary>
    /// Represents the metadata of an arbitrary file containing a page interaction script.
    /// </summary>
    [Serializable]
    public class PageInteractionScriptFile
    {
        /// <summary>
        /// Gets or sets the file name.
        /// </summary>
        public string FileName { get; set; }
        
        /// <summary>
        /// Gets or sets the unique application identifier.
        /// </summary>
        public Guid AppGuid { get; set; }
        
        /// <summary>
        /// Gets or sets the version.
        /// </summary>
        public string Version { get; set; }
    }
}
