/*
 * Carries a delete request as JSON, either as a list of path entries or as one path string. Paths
 * is left out when null, while path is always written.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Diagnostics.CodeAnalysis;

namespace Relativity.Transfer.Dto
{
	[JsonObject(MemberSerialization.OptIn)]
	internal class DeletePathRequestDto
	{
		public DeletePathRequestDto()
		{
			this.Initialize();
		}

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
			this.Paths = new List<PathDto>();
			// Path starts empty rather than null, so an unset value is sent as an empty string.
			this.Path = string.Empty;
		}
	}
}
