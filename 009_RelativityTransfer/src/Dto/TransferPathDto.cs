/*
 * Converts transfer paths to a flat JSON form with kebab-case keys and back. Every field is copied
 * straight across except Tag. ConvertToDto stores the Tag's ToString text, so a round trip returns
 * that text rather than the value that was originally set.
 */
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
    [JsonObject(MemberSerialization.OptIn, IsReference = false)]
    internal class TransferPathDto
    {
        /// <summary>
        /// The defaults describe an empty upload: zero bytes, order 0, no path attributes, and a
        /// null source, target, file name, ID and tag.
        /// </summary>
        public TransferPathDto()
        {
            Bytes = 0;
            Direction = TransferDirection.Upload;
            Order = 0;
            PathAttributes = TransferPathAttributes.None;
            SourcePath = null;
            SourcePathId = null;
            Tag = null;
            TargetFileName = null;
            TargetPath = null;
        }

        [JsonProperty(PropertyName = "bytes")]
        public long Bytes { get; set; }

        [JsonProperty(PropertyName = "direction")]
        public TransferDirection Direction { get; set; }

        [JsonProperty(PropertyName = "order")]
        public int Order { get; set; }

        [JsonProperty(PropertyName = "path-attributes")]
        public TransferPathAttributes PathAttributes { get; set; }

        [JsonProperty(PropertyName = "source-path")]
        public string SourcePath { get; set; }

        /// <summary>
        /// This is nullable, so a path with no assigned ID stays null through conversion and is not
        /// coerced to 0.
        /// </summary>
        [JsonProperty(PropertyName = "source-path-id")]
        public long? SourcePathId { get; set; }

        [JsonProperty(PropertyName = "tag")]
        public string Tag { get; set; }

        [JsonProperty(PropertyName = "target-path")]
        public string TargetPath { get; set; }

        [JsonProperty(PropertyName = "target-filename")]
        public string TargetFileName { get; set; }

        /// <summary>
        /// The argument is not checked; a null path throws a NullReferenceException when path.Bytes
        /// is read.
        /// </summary>
        public static TransferPathDto ConvertToDto(TransferPath path)
        {
            // Tag?.ToString() keeps a missing tag null. Any other tag, for example the number 42,
            // becomes the string "42".
            return new TransferPathDto
                       {
                           Bytes = path.Bytes,
                           Direction = path.Direction,
                           Order = path.Order,
                           PathAttributes = path.PathAttributes,
                           SourcePath = path.SourcePath,
                           SourcePathId = path.SourcePathId,
                           Tag = path.Tag?.ToString(),
                           TargetFileName = path.TargetFileName,
                           TargetPath = path.TargetPath
                       };
        }

        /// <summary>
        /// This is the inverse of ConvertToDto; the Tag is assigned the stored string as it is.
        /// </summary>
        public static TransferPath ConvertToPath(TransferPathDto dto)
        {
            return new TransferPath
                       {
                           Bytes = dto.Bytes,
                           Direction = dto.Direction,
                           Order = dto.Order,
                           PathAttributes = dto.PathAttributes,
                           SourcePath = dto.SourcePath,
                           SourcePathId = dto.SourcePathId,
                           Tag = dto.Tag,
                           TargetFileName = dto.TargetFileName,
                           TargetPath = dto.TargetPath
                       };
        }
    }
}
