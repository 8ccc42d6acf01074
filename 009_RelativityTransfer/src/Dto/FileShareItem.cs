using System;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    /// <summary>
    /// It represents a FileShare Item.
    /// </summary>
    public class FileShareItem
    {
        /// <summary>
        /// Lower-cased enum name, compared against PathType case-insensitively in IsFile.
        /// </summary>
        private static readonly string FileType = FileShareItemType.File.ToString().ToLower();

        private static readonly string DirectoryType = FileShareItemType.Directory.ToString().ToLower();

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        [JsonProperty(PropertyName = "Path")]
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        [JsonProperty(PropertyName = "Name")]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the type of the path.
        /// </summary>
        [JsonProperty(PropertyName = "PathType")]
        public string PathType { get; set; }

        /// <summary>
        /// Gets or sets the last modified date.
        /// </summary>
        [JsonProperty(PropertyName = "Modified")]
        public DateTime Modified { get; set; }

        /// <summary>
        /// Gets or sets the size of the file.
        /// </summary>
        [JsonProperty(PropertyName = "Size")]
        public long Size { get; set; }

        /// <summary>
        /// Returns a value that determines if the <see cref="FileShareItem"/>
        /// instance represents an actual file.
        /// </summary>
        /// <returns>True if the instance is a file, false otherwise.</returns>
        public bool IsFile()
        {
            // Throws NullReferenceException when PathType is null.
            return this.PathType.ToLower() == FileType;
        }
    }
}
