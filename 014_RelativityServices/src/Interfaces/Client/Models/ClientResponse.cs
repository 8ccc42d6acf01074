using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Client.Models
{
	/// <summary>
	/// A Relativity client
	/// </summary>
	public class ClientResponse : ObjectIdentifier, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		/// <summary>
		/// Gets or sets the Client name
		/// </summary>
		/// <remarks>
		/// Is a read-only property
		/// </remarks>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the Client number
		/// </summary>
		/// <remarks>
		/// Is a read-only property
		/// </remarks>
		public string Number { get; set; }

		/// <summary>
		/// Gets or sets the status of the Client
		/// </summary>
		/// <remarks>
		/// Is a read-only property
		/// </remarks>
		public DisplayableObjectIdentifier Status { get; set; }

		/// <summary>
		/// Gets a value indicating whether the Client is a domain
		/// </summary>
		/// <remarks>
		/// Is a read-only property
		/// </remarks>
		public bool IsClientDomain { get; set; }

		/// <summary>
		/// Represents the keywords associated with this Client
		/// </summary>
		/// <remarks>
		/// Is a read-only property
		/// </remarks>
		public string Keywords { get; set; }

		/// <summary>
		/// Represents the notes associated with this Client
		/// </summary>
		/// <remarks>
		/// Is a read-only property
		/// </remarks>
		public string Notes { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was created on
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets the user that creates the ORM object
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets the user that last modified the ORM object
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets the date and time the ORM object was last modified on
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets the meta details object
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets the actions the users' security grants access to
		/// </summary>
		public List<Shared.Models.Action> Actions { get; set; }

        /// <summary>
		/// Initializes a new instance of the <see cref="ClientResponse"/> class.
		/// </summary>
        public ClientResponse()
        {
        }
	}
}
