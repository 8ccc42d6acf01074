/*
 * A request for a yes/no field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class YesNoFieldRequest : BaseFieldRequest
	{
	}
}
