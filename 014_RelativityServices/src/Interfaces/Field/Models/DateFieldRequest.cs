/*
 * A request for a date field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class DateFieldRequest : BaseFieldRequest
	{
	}
}
