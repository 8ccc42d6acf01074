/*
 * Extends FieldRef with the field's type, taken from the Objects data contracts.
 */
namespace Relativity.Services.Field
{
	public class FieldMetadata: FieldRef
	{
		public Relativity.Services.Objects.DataContracts.FieldType FieldType { get; set; }
	}
}
