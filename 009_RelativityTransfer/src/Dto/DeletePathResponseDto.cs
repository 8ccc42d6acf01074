/*
 * Receives the reply to a delete request: an optional error, the list of paths reported back, and
 * a single path, each mapped from its JSON key.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Diagnostics.CodeAnalysis;

namespace Relativity.Transfer.Dto
{
	[JsonObject(MemberSerialization.OptIn)]
	internal class DeletePathResponseDto
	{
		public DeletePathResponseDto()
		{
			this.Initialize();
		}

		[JsonProperty(PropertyName = "error", NullValueHandling = NullValueHandling.Ignore)]
		public AsperaErrorDto Error { get; set; }

		[JsonProperty(PropertyName = "paths", NullValueHandling = NullValueHandling.Ignore)]
		[SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists",
			Justification = "This is required for JSON serialization.")]
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly",
			Justification = "This is required for JSON serialization.")]
		public List<PathDto> Paths { get; set; }

		[JsonProperty(PropertyName = "path")]
		public string Path { get; set; }

		private void Initialize()
		{
			this.Error = null;
			this.Paths = new List<PathDto>();
			// These defaults leave Paths an empty list and Path an empty string, so a reply
			// lacking those keys still gives callers non-null values to read.
			this.Path = string.Empty;
		}
	}
}
