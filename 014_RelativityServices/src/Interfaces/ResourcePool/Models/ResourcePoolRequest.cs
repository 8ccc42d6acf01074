namespace Relativity.Services.Interfaces.ResourcePool.Models
{
	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Gets or sets the object to create or update a resource pool with.
	/// </summary>
	public class ResourcePoolRequest : IHaveKeywordsAndNotes
	{
		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		public string Name
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the secured client.
		/// </summary>
		public Securable<ObjectIdentifier> Client
		{
			// Securable lets an update keep a client the caller cannot read: Secured true with no
			// Value.
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the resource pool is visible.
		/// </summary>
		public bool IsVisible
		{
			// IsVisible is a plain bool, so an omitted value deserializes as false rather than
			// "unchanged".
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the keywords.
		/// </summary>
		public string Keywords
		{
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
	}
}
