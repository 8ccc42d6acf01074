namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;
	using Relativity.Services.ResourceServer.Models.Interfaces;

    /// <summary>
    /// Gets or sets the worker server response.
    /// </summary>
    public class WorkerServerResponse :
		DisplayableObjectIdentifier,
		IHaveType,
		IHaveDisplayableStatus,
		IHaveVersion,
		IHaveKeywordsAndNotes,
		IHaveMetaAndActions,
		IHaveCreatedAndModified
    {
		/// <summary>
		/// Gets or sets the type of this server.
		/// </summary>
		public DisplayableObjectIdentifier Type
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets workstation artifactId.
		/// </summary>
		public long WorkerWorkStationID
		{
			// WorkerWorkStationID is a long while the other IDs in these models are ints, so keep
			// the type when mapping it.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets worker status.
		/// </summary>
		public string WorkerStatus
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the worker is licensed for processing.
		/// </summary>
		public bool IsWorkerLicensedForProcessing
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the number of running threads for this worker.
		/// </summary>
		public int WorkerRunningThreads
		{
			// Running and total thread counts are independent ints. Nothing here enforces running
			// <= total; for example, 3 running of 8 total is only what the service reports.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the total number of available threads.
		/// </summary>
		public int WorkerTotalThreads
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a secured value for the server's parent worker manager server.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> WorkerManagerServer
		{
			// Securable wraps the parent manager. When Secured is true the caller may not see it,
			// and Value should not be relied on.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the list of Designated Work items for this worker.
		/// </summary>
		public List<DisplayableObjectIdentifier> WorkerDesignatedWork
		{
			// Only this list and keywords and notes are copied into a WorkerServerRequest; the
			// rest of this response is read-only.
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
		/// Gets or sets the version.
		/// </summary>
		public string Version
		{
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
		/// Gets or sets the meta for this worker.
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
        /// Returns the actions available for a given resource given the unique combination of permissions and state for a user.
        /// </remarks>
        public List<Action> Actions
		{
			get;
			set;
		}
	}
}
