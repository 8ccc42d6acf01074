/*
 * A request for a user field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class UserFieldRequest : BaseFieldRequest
	{
	}
}
