namespace Relativity.Services.Interfaces.Group.Models
{
	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Services input class used to contain necessary fields for API operations concerning groups
	/// </summary>
	public class GroupRequest
	{
		/// <summary>
		/// Gets or sets the client.
		/// </summary>
		public Securable<ObjectIdentifier> Client { get; set; }

		/// <summary>
		/// Gets or sets the name of the group.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the keywords that are used to tag the object.
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets notes containing detailed information about the object.
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Initializes a new instance of <see cref="GroupRequest"/> using a <see cref="GroupResponse"/>.
		/// </summary>
		/// <param name="groupResponse">An existing <see cref="GroupResponse"/> used to populate the request.</param>
		public GroupRequest(GroupResponse groupResponse)
		{
			// Mirrors the response's security state: an unsecured client keeps only its
			// ArtifactID, and a secured one becomes an empty securable marked Secured. The false
			// arm relies on a conversion from ObjectIdentifier to Securable. A null Client on the
			// response throws here.
			this.Client = groupResponse.Client.Secured switch
			{
				false => new ObjectIdentifier()
				{
					ArtifactID = groupResponse.Client.Value.ArtifactID,
				},
				true => new Securable<ObjectIdentifier>()
				{
					Secured = true,
				},
			};

			// Audit, meta, action and group type fields exist only on the response and are left
			// out.
			this.Keywords = groupResponse.Keywords;
			this.Name = groupResponse.Name;
			this.Notes = groupResponse.Notes;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="GroupRequest"/> class.
		/// </summary>
		public GroupRequest()
		{
		}

		/// <summary>
		/// Converts a <see cref="GroupResponse"/> into a <see cref="GroupRequest"/> using <see cref="GroupRequest(GroupResponse)"/>.
		/// </summary>
		/// <param name="response">An existing <see cref="GroupResponse"/> to be converted.</param>
		public static implicit operator GroupRequest(GroupResponse response)
		{
			// The conversion runs silently on assignment, so a null response throws inside the
			// constructor.
			return new GroupRequest(response);
		}
	}
}
