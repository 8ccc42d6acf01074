/*
 * Plain id-and-name pair, shaped the same as the branding queue status.
 */
namespace Relativity.Services.DataContracts.DTOs.Results.StaticObject
{
	public class OCRQueueStatus
	{
		public int Id { get; set; }

		public string Name { get; set; }
	}
}
