/*
 * A request for a whole number field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class WholeNumberFieldRequest : BaseFieldRequest
	{
	}
}
