/*
 * Plain data holder for one catalog field: a GUID key, external and friendly names, description,
 * data type, category and length.
 */
namespace Relativity.Services.FieldMapping
{
	using System;

	public class CatalogInfo
	{
		public Guid FieldIdentifier { get; set; }

		public string ExternalFieldName { get; set; }

		public string FriendlyName { get; set; }

		public string Description { get; set; }

		public string DataType { get; set; }

		public string Category { get; set; }

		public int Length { get; set; }
	}
}
