/*
 * One field value of a queried item: its name, an untyped value, its artifact id and guids, and
 * its field type as text.
 */
using System;

namespace Relativity.Services.ObjectQuery
{
	public class DataItemFieldResult
	{
		public string Name { get; set; }
		public object Value { get; set; }
		public int ArtifactId { get; set; }
		public Guid[] ArtifactGuids { get; set; }
		public string FieldType { get; set; }
	}
}
