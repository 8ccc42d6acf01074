namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;
	using Relativity.Services.ResourceServer.Models.Interfaces;

	/// <summary>
	/// Gets or sets the response for the work manager.
	/// </summary>
	public class WorkerManagerServerResponse :
		DisplayableObjectIdentifier,
		IHaveType,
		IHaveDisplayableStatus,
		IHaveVersion,
		IHaveTemporaryDirectory,
		IHaveWindowsServiceStatus,
		IHaveKeywordsAndNotes,
		IHaveMetaAndActions,
		IHaveCreatedAndModified
    {
		/// <summary>
		/// Gets or sets the type of this server.
		/// </summary>
		public DisplayableObjectIdentifier Type
		{
			// Type and Status come back as displayable identifiers so callers get both the ID and
			// a name to show.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the status of this server.
		/// </summary>
		public DisplayableObjectIdentifier Status
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the server name.
		/// </summary>
		public string ServerName
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether this server is the default.
		/// </summary>
		public bool IsDefault
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the temporary directory.
		/// </summary>
		public string TemporaryDirectory
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the version.
		/// </summary>
		public string Version
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the inventory agent priority for this server.
		/// </summary>
		public int InventoryPriority
		{
			// The priority values below are plain ints with no range check in this model. Their
			// meaning and valid range are decided by the service.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the discovery agent priority for this server.
		/// </summary>
		public int DiscoveryPriority
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the publish agent priority for this server.
		/// </summary>
		public int PublishPriority
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the mass imaging agent priority for this server.
		/// </summary>
		public int MassImagingPriority
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the image on the fly agent priority for this server.
		/// </summary>
		public int ImageOnTheFlyPriority
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the single save as PDF agent priority for this server.
		/// </summary>
		public int SingleSaveAsPdfPriority
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the mass save as PDF agent priority for this server.
		/// </summary>
		public int MassSaveAsPdfPriority
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the windows service status.
		/// </summary>
		public string WindowsServiceStatus
		{
			// Kept as a string, not an enum, so whatever the service reports is passed through
			// unchanged.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets any keywords for this server.
		/// </summary>
		public string Keywords
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets any notes for this server.
		/// </summary>
		public string Notes
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the created on date..
		/// </summary>
		public DateTime CreatedOn
		{
			// CreatedOn and LastModifiedOn are non-nullable DateTime, so an unset value reads as
			// DateTime.MinValue rather than null.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets information about the person who created this server.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the last modified by value.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the last modified on date.
		/// </summary>
		public DateTime LastModifiedOn
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the meta for this worker manager.
		/// </summary>
		public Meta Meta
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a list of Actions for this resource.
		/// </summary>
		/// <remarks>
		/// Returns the actions available for a given resource given the unique combination of permissions and state for a
		/// user.
		/// </remarks>
		public List<Action> Actions
		{
			// Null when the service sends no actions; unlike MatterResponse, there is no
			// initializer here.
			get;
			set;
		}
    }
}
