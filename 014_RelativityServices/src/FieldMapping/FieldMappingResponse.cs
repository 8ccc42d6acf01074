/*
 * One page of mappable source fields together with a separate total count.
 */
namespace Relativity.Services.FieldMapping
{
	using System.Collections.Generic;

	public class FieldMappingResponse
	{
		public int TotalCount { get; set; }

		public List<MappableSourceField> MappableFields { get; set; }
	}
}
