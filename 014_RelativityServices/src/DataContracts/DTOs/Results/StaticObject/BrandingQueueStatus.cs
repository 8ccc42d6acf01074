/*
 * Plain id-and-name pair with an integer Id.
 */
namespace Relativity.Services.DataContracts.DTOs.Results.StaticObject
{
	public class BrandingQueueStatus
	{
		public int Id { get; set; }

		public string Name { get; set; }
	}
}
