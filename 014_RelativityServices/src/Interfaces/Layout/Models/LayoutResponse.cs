namespace Relativity.Services.Interfaces.Layout.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Services output class for layouts.
	/// </summary>
	public class LayoutResponse : DisplayableObjectIdentifier, IHaveMetaAndActions, IHaveKeywordsAndNotes, IHaveCreatedAndModified
	{
		/// <summary>
		/// Gets or sets the object type used in the layout object.
		/// </summary>
		public Securable<ObjectTypeIdentifier> ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the order type in which the object types will display relative to other objects.
		/// </summary>
		public string Order { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether another layout cannot be assigned to the object type.
		/// </summary>
		public bool OverwriteProtection { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether copying from the previous layout is allowed when a layout is assigned to an object type.
		/// </summary>
		public bool AllowCopyFromPrevious { get; set; }

		/// <summary>
		/// Gets or sets the relativity applications attached to the layout object.
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> RelativityApplications { get; set; }

		/// <summary>
		/// Gets or sets the create date and time of the layout object.
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets or sets the user that created the layout object.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets or sets the user that last modified the layout object.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets or sets the date and time that the layout object was last modified on.
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the keywords that are used to tag the object.
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets notes containing detailed information about the object.
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets or sets the meta object that describes the actions taken by the user for the specific user.
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets or sets the owner information.
		/// </summary>
		public DisplayableObjectIdentifier Owner { get; set; }

		/// <inheritdoc />
		public List<Action> Actions { get; set; } = new List<Action>();
	}
}
