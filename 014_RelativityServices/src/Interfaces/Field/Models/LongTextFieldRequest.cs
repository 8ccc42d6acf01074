/*
 * A request for a long text field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class LongTextFieldRequest : BaseFieldRequest
	{
	}
}
