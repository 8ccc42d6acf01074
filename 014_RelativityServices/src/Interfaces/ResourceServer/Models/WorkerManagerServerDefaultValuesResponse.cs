/*
 * Holds a default priority for each of seven kinds of worker manager job;
 * WorkerManagerServerRequest can be seeded from it.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class WorkerManagerServerDefaultValuesResponse
	{
		public int InventoryPriority { get; set; }

		public int DiscoveryPriority { get; set; }

		public int PublishPriority { get; set; }

		public int MassImagingPriority { get; set; }

		public int ImageOnTheFlyPriority { get; set; }

		public int SingleSaveAsPdfPriority { get; set; }

		public int MassSaveAsPdfPriority { get; set; }
	}
}
