/*
 * Carries one named metric and its custom key-value data for JSON output; only the two marked
 * properties are serialized.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
	[JsonObject(MemberSerialization.OptIn)]
	internal class ApmMetricDto
	{
		public ApmMetricDto()
		{
			Initialize();
		}
		
		public ApmMetricDto(string name, IDictionary<string, object> customData)
		{
			Name = name;
			// Copies the caller's dictionary, so later changes to it don't alter this metric.
			CustomData = new Dictionary<string, object>(customData);
		}

		[JsonProperty(PropertyName = "Name")]
		public string Name { get; set; }

		[JsonProperty(PropertyName = "CustomData")]
		public Dictionary<string, object> CustomData { get; set; }

		private void Initialize()
		{
			CustomData = new Dictionary<string, object>();
			Name = null;
		}
	}
}
