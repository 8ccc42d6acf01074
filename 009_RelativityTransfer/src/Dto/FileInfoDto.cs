/*
 * Maps the JSON details of one file or directory: its name, path, type, size, modification time
 * and storage root, plus an optional error. Initialize sets the defaults that a reply with missing
 * keys leaves in place.
 */
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
	// Note this is for a response of a single fileinfo OR a single dir details
	[JsonObject(MemberSerialization.OptIn)]
	internal class FileInfoDto
	{
		public FileInfoDto()
		{
			this.Initialize();
		}

		[JsonProperty(PropertyName = "mtime")]
		public string DateModified { get; set; }

		[JsonProperty(PropertyName = "error", NullValueHandling = NullValueHandling.Ignore)]
		public AsperaErrorDto Error { get; set; }

		[JsonProperty(PropertyName = "basename")]
		public string Name { get; set; }

		[JsonProperty(PropertyName = "path")]
		public string Path { get; set; }

		[JsonProperty(PropertyName = "type")]
		public string PathType { get; set; }

		/// <summary>
		/// Size is a long that defaults to 0, so a reply without a size cannot be told apart from
		/// an empty file.
		/// </summary>
		[JsonProperty(PropertyName = "size")]
		public long Size { get; set; }

		[JsonProperty(PropertyName = "storage_root")]
		public string StorageRoot { get; set; }

		private void Initialize()
		{
			this.DateModified = null;
			this.Error = null;
			this.Path = null;
			this.PathType = null;
			this.Size = 0;
			this.StorageRoot = null;
		}
	}
}
