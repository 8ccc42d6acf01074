/*
 * Serializable record of one mapping between an external field and a Relativity field, with type,
 * category, encoding and length details for both sides.
 */
namespace Relativity.Services.FieldMapping
{
	using System;
	using System.Runtime.Serialization;

	[Serializable]
	public class ExternalMapping
	{
		[DataMember]
		public int MappingId { get; set; }

		/// <summary>
		/// FieldArtifactId and FieldGuid are both nullable, so a mapping can carry either
		/// identifier, both or neither.
		/// </summary>
		[DataMember]
		public int? FieldArtifactId { get; set; }

		[DataMember]
		public Guid? FieldGuid { get; set; }

		[DataMember]
		public string RelativityFieldName { get; set; }

		[DataMember]
		public int FieldTypeId { get; set; }

		[DataMember]
		public bool EnableDataGrid { get; set; }

		[DataMember]
		public string ExternalFieldName { get; set; }

		[DataMember]
		public string ExternalFieldSource { get; set; }

		[DataMember]
		public string FriendlyName { get; set; }

		[DataMember]
		public bool UseUnicodeEncoding { get; set; }

		/// <summary>
		/// Both lengths are nullable, so an unknown length stays null rather than 0.
		/// </summary>
		[DataMember]
		public int? CatalogLength { get; set; }

		[DataMember]
		public int? CurrentLength { get; set; }

		[DataMember]
		public int ObjectType { get; set; }

		[DataMember]
		public bool IsArtifactBaseField { get; set; }

		[DataMember]
		public int FieldCategory { get; set; }

		[DataMember]
		public int? AssociativeArtifactTypeID { get; set; }
	}
}
