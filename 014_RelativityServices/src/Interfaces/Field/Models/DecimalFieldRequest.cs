/*
 * A request for a decimal field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class DecimalFieldRequest : BaseFieldRequest
	{
	}
}
