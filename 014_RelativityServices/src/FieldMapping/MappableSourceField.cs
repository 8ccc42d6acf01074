/*
 * Serializable description of one mappable source field: category, source and friendly names,
 * description, data type, length and an array of MappedFields names.
 */
namespace Relativity.Services.FieldMapping
{
	using System;
	using System.Runtime.Serialization;

	[Serializable]
	public class MappableSourceField
	{
		[DataMember]
		public string Category { get; set; }

		[DataMember]
		public string SourceName { get; set; }

		[DataMember]
		public string FriendlyName { get; set; }

		[DataMember]
		public string Description { get; set; }

		[DataMember]
		public string DataType { get; set; }

		[DataMember]
		public string[] MappedFields { get; set; }

		[DataMember]
		public int Length { get; set; }
	}
}
