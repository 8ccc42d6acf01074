/*
 * Names the user, by integer ID, for a batch checkout.
 */
namespace Relativity.Services.Batching
{
	public class BatchCheckout
	{
		public int UserId { get; set; }
	}
}
