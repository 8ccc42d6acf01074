namespace Relativity.Services.Interfaces.MassOperation.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents custom page mass operation data required to create.
	/// </summary>
	public class CustomPageMassOperationRequest
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="CustomPageMassOperationRequest"/> class.
		/// </summary>
		public CustomPageMassOperationRequest()
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomPageMassOperationRequest"/> class from the given response object.
		/// </summary>
		/// <param name="response">
		/// The response model to use to set as the properties.
		/// </param>
		public CustomPageMassOperationRequest(MassOperationResponse response)
        {
            // The response is dereferenced without a null check, so a null response, object type
            // or application list throws NullReferenceException.
            this.Name = response.Name;
            this.Url = response.Url;
            // OpenInModal is not copied and stays false.
            this.PopupHeight = response.PopupHeight;
            this.PopupWidth = response.PopupWidth;
            // Only the ArtifactID of the object type is kept; other identifier members are left at
            // their defaults.
            this.ObjectType = new ObjectTypeIdentifier() { ArtifactID = response.ObjectType.ArtifactID };
            // Adds to the list created by the property initializer. Hidden applications are not in
            // ViewableItems and are dropped.
            foreach (var item in response.RelativityApplications.ViewableItems)
            {
                // Built as a DisplayableObjectIdentifier but stored in a List<ObjectIdentifier>,
                // so only the base identifier members matter when sent.
                var applicationId = new DisplayableObjectIdentifier() { ArtifactID = item.ArtifactID };
                this.RelativityApplications.Add(applicationId);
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
		/// Gets or sets the relativity applications identifiers.
		/// </summary>
		public List<ObjectIdentifier> RelativityApplications
        {
            // Initialized empty so the response constructor can Add to it directly.
            get; set;
        } = new List<ObjectIdentifier>();

		/// <summary>
		/// Gets or sets the custom page rendering url.
		/// </summary>
		public string Url
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the height of the pop-up window in pixels.
		/// </summary>
		public int PopupHeight
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets the width of the pop-up window in pixels.
		/// </summary>
		public int PopupWidth
        {
            get; set;
        }

		/// <summary>
		/// Gets or sets a value indicating whether the mass operation is opened in modal.
		/// </summary>
		public bool OpenInModal
        {
            get; set;
        }
    }
}
