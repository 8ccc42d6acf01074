namespace Relativity.Services.Interfaces.ResourcePool.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Gets or sets the resource pool response.
	/// </summary>
	public class ResourcePoolResponse :
		DisplayableObjectIdentifier,
		IHaveKeywordsAndNotes,
		IHaveMetaAndActions,
		IHaveCreatedAndModified
	{
		/// <summary>
		/// Gets or sets the secured client.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> Client
		{
			// The response carries a displayable client, while the request takes a plain
			// ObjectIdentifier. Convert it when building a request from this response.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the resource pool is visible.
		/// </summary>
		public bool IsVisible
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the keywords.
		/// </summary>
		public string Keywords
		{
			// Keywords and Notes are free text, with no length limit enforced in this model.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the notes.
		/// </summary>
		public string Notes
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the created on date.
		/// </summary>
		public DateTime CreatedOn
		{
			// Non-nullable dates default to DateTime.MinValue if the service omits them.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the created by user.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the last modified by user.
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
        /// Gets or sets the meta property.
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
