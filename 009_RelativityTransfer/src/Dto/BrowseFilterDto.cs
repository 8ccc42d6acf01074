/*
 * Describes the filter part of a browse request as JSON: depth limits, name patterns, entry types,
 * modification-time bounds and size bounds. Every property is nullable and skipped when null, so a
 * freshly built filter serializes to an empty object and callers set only the criteria they want.
 */
using System.Diagnostics.CodeAnalysis;
using Newtonsoft.Json;
using System.Collections.Generic;

namespace Relativity.Transfer.Dto
{
	[JsonObject(MemberSerialization.OptIn)]
	internal class BrowseFilterDto
	{
		/// <summary>
		/// Type names for FilterTypes; FilterTypeFileAndDirectory returns both together.
		/// </summary>
		public const string FilterTypeFile = "file";
		public const string FilterTypeDirectory = "directory";

		public BrowseFilterDto()
		{
			this.Initialize();
		}

		public static IList<string> FilterTypeFileAndDirectory
		{
			// A new array is built on each get, so a caller that edits the returned list never
			// changes what later callers see; Add or Remove throw because an array has a fixed
			// size.
			get { return new[] { FilterTypeFile, FilterTypeDirectory }; }
		}

		[JsonProperty(PropertyName = "depth_min", NullValueHandling = NullValueHandling.Ignore)]
		public int? DepthMin { get; set; }

		[JsonProperty(PropertyName = "depth_max", NullValueHandling = NullValueHandling.Ignore)]
		public int? DepthMax { get; set; }

		[JsonProperty(PropertyName = "basenames", NullValueHandling = NullValueHandling.Ignore)]
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly",
			Justification = "This is required to support serialization.")]
		public IList<string> FileNameFilters { get; set; }

		[JsonProperty(PropertyName = "types", NullValueHandling = NullValueHandling.Ignore)]
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly",
			Justification = "This is required to support serialization.")]
		public IList<string> FilterTypes { get; set; }

		[JsonProperty(PropertyName = "mtime_min", NullValueHandling = NullValueHandling.Ignore)]
		public string MinDate { get; set; }

		[JsonProperty(PropertyName = "mtime_max", NullValueHandling = NullValueHandling.Ignore)]
		public string MaxDate { get; set; }

		/// <summary>
		/// The size bounds are strings, not numbers, so they are written to JSON as strings exactly
		/// as given.
		/// </summary>
		[JsonProperty(PropertyName = "size_max", NullValueHandling = NullValueHandling.Ignore)]
		public string SizeMax { get; set; }

		[JsonProperty(PropertyName = "size_min", NullValueHandling = NullValueHandling.Ignore)]
		public string SizeMin { get; set; }

		private void Initialize()
		{
			this.DepthMin = null;
			this.DepthMax = null;
			this.FileNameFilters = null;
			this.FilterTypes = null;
			this.MinDate = null;
			this.MaxDate = null;
		}
	}
}
