/*
 * A request for a currency field; it adds no members to BaseFieldRequest.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public class CurrencyFieldRequest : BaseFieldRequest
	{
	}
}
