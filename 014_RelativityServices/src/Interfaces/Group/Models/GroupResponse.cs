namespace Relativity.Services.Interfaces.Group.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Services output class for groups.
	/// </summary>
	public class GroupResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the client.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> Client { get; set; }

		/// <summary>
		/// Gets or sets the type of the group (Standard vs Group Everyone).
		/// </summary>
		public GroupType GroupType { get; set; }

		/// <summary>
		/// Gets or sets the keywords that are used to tag the object.
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets notes containing detailed information about the object.
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets or sets the create date and time of the group.
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets or sets the user that created the group.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets or sets the user that last modified the group.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets or sets the date and time that the group was last modified on.
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the meta object that describes the actions taken by the user for the specific user.
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets or sets the actions.
		/// </summary>
		public List<Action> Actions { get; set; }
	}
}
