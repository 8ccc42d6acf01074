namespace Relativity.Services.Interfaces.MassOperation.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents event handler mass operation data required to create.
	/// </summary>
	public class EventHandlerMassOperationRequest
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="EventHandlerMassOperationRequest"/> class.
		/// </summary>
		public EventHandlerMassOperationRequest()
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="EventHandlerMassOperationRequest"/> class from the given response object.
		/// </summary>
		/// <param name="response">
		/// The response model to use to set as the properties.
		/// </param>
		public EventHandlerMassOperationRequest(MassOperationResponse response)
        {
            // A null response, object type, layout or application list throws here, since none is
            // null-checked.
            this.Name = response.Name;
            this.EventHandlerID = response.EventHandlerID;
            this.ObjectType = new ObjectTypeIdentifier() { ArtifactID = response.ObjectType.ArtifactID };
            // The Secured flag is copied first so a hidden layout is sent back as Secured with no
            // Value.
            this.Layout = new Securable<ObjectIdentifier>
                              {
                                  Secured = response.Layout.Secured,
                              };
            // Value is read only when the layout is visible, and only its ArtifactID is kept.
            if (!response.Layout.Secured)
            {
                this.Layout.Value = new ObjectIdentifier()
                                        {
                                            ArtifactID = response.Layout.Value.ArtifactID,
                                        };
            }

            // Built fresh here because this property has no initializer; the default constructor
            // leaves it null.
            this.RelativityApplications = new List<ObjectIdentifier>();
            // Only viewable applications survive; secured ones are dropped.
            foreach (var item in response.RelativityApplications.ViewableItems)
            {
                var displayableObjectIdentifier = new DisplayableObjectIdentifier() { ArtifactID = item.ArtifactID };
                this.RelativityApplications.Add(displayableObjectIdentifier);
            }
        }

		/// <summary>
		/// Gets or sets the name of the mass operation.
		/// </summary>
		public string Name
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the object type that the mass operation applies to.
		/// </summary>
		public ObjectTypeIdentifier ObjectType
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the applications that this mass operation is available.
		/// </summary>
		public List<ObjectIdentifier> RelativityApplications
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the event handler ID.
		/// </summary>
		public int EventHandlerID
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the layout this mass operation is available.
		/// </summary>
		public Securable<ObjectIdentifier> Layout
        {
            get; set;
        }
    }
}
