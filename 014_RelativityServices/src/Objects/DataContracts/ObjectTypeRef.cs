namespace Relativity.Services.Objects.DataContracts
{
	using System;

	/// <summary>
	/// Represents an object reference for a Relativity object type.
	/// </summary>
	public class ObjectTypeRef : IObjectType, IHasArtifactID, IHasIdentifyingInformation, IHasName, IHasArtifactTypeID, IHasGuid
	{
		/// <summary>
		/// Gets or sets the ID of the object type to reference.
		/// The artifact id of the object.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the name of the object.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the guid of the object.
		/// </summary>
		public Guid? Guid { get; set; }

		/// <summary>
		/// Gets or sets the artifact ID of the object.
		/// </summary>
		public int ArtifactTypeID { get; set; }
	}
}
