/*
 * Maps the JSON system-information reply of a node: identity, version, license data, capability
 * and setting lists, and an optional error. Flags and dates arrive as raw strings and are turned
 * into typed values by computed properties that are worked out again on every read. Those computed
 * properties carry no JsonProperty, so OptIn serialization never writes them.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Relativity.Transfer.Dto
{
	[JsonObject(MemberSerialization.OptIn)]
	internal class SystemInfoResponseDto
	{
		public SystemInfoResponseDto()
		{
			this.Initialize();
		}

		[JsonProperty(PropertyName = "application")]
		public string Application { get; set; }

		[JsonProperty(PropertyName = "async_reporting")]
		public string AsyncReportingString { get; set; }

		/// <summary>
		/// True only when the raw string equals yes in any letter case; null, empty or any other
		/// text gives false. For example YES gives true and no gives false.
		/// </summary>
		public bool AsyncReporting => string.Compare(this.AsyncReportingString, "yes", StringComparison.OrdinalIgnoreCase) == 0;

		[JsonProperty(PropertyName = "capabilities")]
		public List<NameValuePairDto> Capabilities { get; set; }
		
		[JsonProperty(PropertyName = "cluster_id")]
		public Guid ClusterId { get; set; }

		[JsonProperty(PropertyName = "current_time")]
		public string CurrentTimeStr { get; set; }

		/// <summary>
		/// Each read passes CurrentTimeStr to SerializationHelper anew, so changing the string
		/// changes the result.
		/// </summary>
		public DateTime? CurrentTime => SerializationHelper.DeserializeFromDateTime(this.CurrentTimeStr);

		[JsonProperty(PropertyName = "docroot")]
		public string DocRoot { get; set; }

		[JsonProperty(PropertyName = "error", NullValueHandling = NullValueHandling.Ignore)]
		public AsperaErrorDto Error { get; set; }

		[JsonProperty(PropertyName = "license_expiration_date")]
		public string LicenseExpirationDateStr { get; set; }

		public DateTime? LicenseExpirationDate => SerializationHelper.DeserializeFromDateTime(this.LicenseExpirationDateStr);

		[JsonProperty(PropertyName = "license_max_rate")]
		public string LicenseMaxTransferRate { get; set; }

		[JsonProperty(PropertyName = "node_id")]
		public Guid NodeId { get; set; }

		[JsonProperty(PropertyName = "os")]
		public string OperatingSystem { get; set; }

		[JsonProperty(PropertyName = "settings")]
		public List<NameValuePairDto> Settings { get; set; }

		[JsonProperty(PropertyName = "transfer_activity_reporting")]
		public string TransferActivityReportingString { get; set; }

		public bool TransferActivityReporting => string.Compare(this.TransferActivityReportingString, "yes", StringComparison.OrdinalIgnoreCase) == 0;

		[JsonProperty(PropertyName = "transfer_user")]
		public string TransferUser { get; set; }

		[JsonProperty(PropertyName = "version")]
		public string Version { get; set; }

		private void Initialize()
		{
			this.Application = null;
			this.AsyncReportingString = null;
			// The ids default to Guid.Empty, which is what callers see when the reply omits them.
			this.ClusterId = Guid.Empty;
			this.CurrentTimeStr = null;
			this.DocRoot = null;
			this.Error = null;
			this.LicenseExpirationDateStr = null;
			this.LicenseMaxTransferRate = null;
			this.NodeId = Guid.Empty;
			this.OperatingSystem = null;
			this.TransferActivityReportingString = null;
			this.TransferUser = null;
			this.Version = null;
		}
	}
}
