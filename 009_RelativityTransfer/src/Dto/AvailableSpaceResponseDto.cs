/*
 * Holds the JSON reply to an available-space query: an optional error object and a list of
 * per-path space entries. OptIn serialization means only the two attributed properties are read or
 * written.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
	[JsonObject(MemberSerialization.OptIn)]
	internal class AvailableSpaceResponseDto
	{
		public AvailableSpaceResponseDto()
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
		public List<AvailableSpaceDto> Paths { get; set; }

		private void Initialize()
		{
			this.Error = null;
			// Paths starts as an empty list, so a reply without a paths key leaves callers an
			// empty list rather than null.
			this.Paths = new List<AvailableSpaceDto>();
		}
	}
}
