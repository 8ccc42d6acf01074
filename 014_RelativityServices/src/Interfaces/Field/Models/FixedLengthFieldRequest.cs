/*
 * A request for a fixed-length text field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class FixedLengthFieldRequest : BaseFieldRequest
	{
	}
}
