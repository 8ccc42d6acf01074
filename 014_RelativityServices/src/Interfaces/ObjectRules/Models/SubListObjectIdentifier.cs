namespace Relativity.Services.Interfaces.ObjectRules.Models
{
	using System;
	using System.Collections.Generic;

	/// <summary>
	/// Gets or sets the subList object identifier.
	/// </summary>
	public class SubListObjectIdentifier
    {
		/// <summary>
		/// Gets or sets the artifact ID.
		/// </summary>
		public int ArtifactID
        {
			get; set;
        }

		/// <summary>
		/// Gets or sets the object name.
		/// </summary>
		public string Name
        {
			get; set;
        }

		/// <summary>
		/// Gets or sets the type of this artifact.
		/// </summary>
		public int ArtifactTypeID
        {
			get; set;
        }

		/// <summary>
		/// Gets or sets the list type of this artifact.
		/// </summary>
		public ListType ListType
        {
			// ListType and ObjectTypeName are not carried into SubListButtonVisibilityRuleRequest.
			get; set;
        }

		/// <summary>
		/// Gets or sets the name of object Type.
		/// </summary>
		public string ObjectTypeName
        {
			get; set;
        }

		/// <summary>
		/// Gets or sets a list of GUIDs corresponding to this artifact.
		/// </summary>
		/// <remarks>
		/// This list is meant to be used primarily for legacy integration, and in severely limited circumstances in new development.
		/// </remarks>
		public List<Guid> Guids
		{
			// Initialized empty, so Guids is non-null unless a caller or deserializer assigns
			// null.
			get; set;
		} = new List<Guid>();
    }
}
