/*
 * Create or update payload for a worker manager server, holding a name, host server name, default
 * flag, temporary directory, seven job priorities, keywords and notes. It can be filled by hand,
 * copied in full from a WorkerManagerServerResponse, or seeded with only the priorities from a
 * WorkerManagerServerDefaultValuesResponse. Each copying constructor also backs an implicit
 * conversion of the same type.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;

	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	public class WorkerManagerServerRequest : IHaveName, IHaveTemporaryDirectory, IHaveKeywordsAndNotes
	{
		public string Name { get; set; }

		public string ServerName { get; set; }

		public bool IsDefault { get; set; }

		public string TemporaryDirectory { get; set; }

		public int InventoryPriority { get; set; }

		public int DiscoveryPriority { get; set; }

		public int PublishPriority { get; set; }

		public int MassImagingPriority { get; set; }

		public int ImageOnTheFlyPriority { get; set; }

		public int SingleSaveAsPdfPriority { get; set; }

		public int MassSaveAsPdfPriority { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public WorkerManagerServerRequest()
		{
		}

		/// <summary>
		/// Copies all thirteen properties one for one. A null response throws
		/// ArgumentNullException, including when this constructor is reached through the implicit
		/// conversion.
		/// </summary>
		public WorkerManagerServerRequest(WorkerManagerServerResponse response)
		{
			if (response == null)
			{
				throw new ArgumentNullException("response");
			}

			this.Name = response.Name;
			this.ServerName = response.ServerName;
			this.IsDefault = response.IsDefault;
			this.TemporaryDirectory = response.TemporaryDirectory;
			this.InventoryPriority = response.InventoryPriority;
			this.DiscoveryPriority = response.DiscoveryPriority;
			this.PublishPriority = response.PublishPriority;
			this.MassImagingPriority = response.MassImagingPriority;
			this.ImageOnTheFlyPriority = response.ImageOnTheFlyPriority;
			this.SingleSaveAsPdfPriority = response.SingleSaveAsPdfPriority;
			this.MassSaveAsPdfPriority = response.MassSaveAsPdfPriority;
			this.Keywords = response.Keywords;
			this.Notes = response.Notes;
		}

		/// <summary>
		/// Fills only the seven priorities, so Name, ServerName, TemporaryDirectory, Keywords and
		/// Notes stay null and IsDefault stays false. Null defaults throw ArgumentNullException.
		/// </summary>
		public WorkerManagerServerRequest(WorkerManagerServerDefaultValuesResponse defaultValues)
		{
			if (defaultValues == null)
			{
				throw new ArgumentNullException("defaultValues");
			}
			
			this.InventoryPriority = defaultValues.InventoryPriority;
			this.DiscoveryPriority = defaultValues.DiscoveryPriority;
			this.PublishPriority = defaultValues.PublishPriority;
			this.MassImagingPriority = defaultValues.MassImagingPriority;
			this.ImageOnTheFlyPriority = defaultValues.ImageOnTheFlyPriority;
			this.SingleSaveAsPdfPriority = defaultValues.SingleSaveAsPdfPriority;
			this.MassSaveAsPdfPriority = defaultValues.MassSaveAsPdfPriority;
		}
		
		public static implicit operator WorkerManagerServerRequest(WorkerManagerServerResponse response)
		{
			return new WorkerManagerServerRequest(response);
		}

		/// <summary>
		/// Because two implicit conversions exist, a caller can assign either a server response or
		/// a default-values object directly to a variable of this type; both throw on null.
		/// </summary>
		public static implicit operator WorkerManagerServerRequest(WorkerManagerServerDefaultValuesResponse defaultValues)
		{
			return new WorkerManagerServerRequest(defaultValues);
		}
	}
}
