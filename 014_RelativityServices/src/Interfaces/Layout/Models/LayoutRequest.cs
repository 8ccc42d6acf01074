namespace Relativity.Services.Interfaces.Layout.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Services input class used to contain necessary fields for API operations concerning layouts
	/// </summary>
	public class LayoutRequest
	{
		/// <summary>
		/// Gets or sets the object type used in the layout object.
		/// </summary>
		public Securable<ObjectTypeIdentifier> ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the name of the object type layout.
		/// </summary>
		public string Name { get; set; }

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
		public List<ObjectIdentifier> RelativityApplications { get; set; }

		/// <summary>
		/// Gets or sets the keywords that are used to tag the object.
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets notes containing detailed information about the object.
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="LayoutRequest"/> class.
		/// </summary>
		public LayoutRequest()
		{
		}

		/// <summary>
		/// Gets or sets owner information.
		/// </summary>
		public ObjectIdentifier Owner { get; set; }

		/// <summary>
		/// Initializes a new instance of <see cref="LayoutRequest"/> using a <see cref="LayoutResponse"/>.
		/// </summary>
		/// <param name="layoutResponse">An existing <see cref="LayoutResponse"/> used to populate the request.</param>
		public LayoutRequest(LayoutResponse layoutResponse)
		{
			// Only the Secured flag is copied up front, so a secured object type reaches the
			// request with no value and its identifier stays hidden.
			this.ObjectType = new Securable<ObjectTypeIdentifier>()
			{
				Secured = layoutResponse.ObjectType.Secured,
			};

			// Reading Value is guarded because a secured object type may have no readable value;
			// only the ArtifactID is carried over, since the request needs the reference and not
			// the display name.
			if (!layoutResponse.ObjectType.Secured)
			{
				this.ObjectType.Value = new ObjectTypeIdentifier
				{
					ArtifactID = layoutResponse.ObjectType.Value.ArtifactID,
				};
			}

			// RelativityApplications is not copied: the response holds a secured list of
			// displayable identifiers, while the request takes plain identifiers, so callers must
			// set it themselves.
			this.Name = layoutResponse.Name;
			this.Order = layoutResponse.Order;
			this.OverwriteProtection = layoutResponse.OverwriteProtection;
			this.AllowCopyFromPrevious = layoutResponse.AllowCopyFromPrevious;
			this.Keywords = layoutResponse.Keywords;
			this.Notes = layoutResponse.Notes;
			// Owner is assigned by reference, so the request and the response share one owner
			// object.
			this.Owner = layoutResponse.Owner;
		}
	}
}
