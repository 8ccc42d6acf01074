/*
 * A reference to a view by ArtifactID, Name and a list of GUIDs, each bound through DataLocation
 * attributes on ExtendedView.
 */
namespace Relativity.Services.View
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;

	using Kepler;
	using Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	using Relativity.Services;


	#region View

	/// <exclude/>
	public class ViewRef
	{

        [DataLocation("ExtendedView", "ArtifactID", "ArtifactID", FieldType.WholeNumber, 4, "", "", "", "ArtifactID")]
        public int ArtifactID { get; set; }

		[DataLocation("ExtendedView", "Name", "Name", FieldType.FixedLengthText, 4, "", "", "", "Name")]
		public string Name { get; set; }

		/// <summary>
		/// The GUIDs come from ArtifactGuid as a multiple-object entry, joined on ArtifactID to the
		/// ArtifactID of ExtendedView.
		/// </summary>
		[DataLocation("ArtifactGuid",
			"ArtifactGuid",
			"ArtifactGuid",
			FieldType.MultipleObject,
			4,
			"",
			"",
			"",
			"Guids",
			MultipleObjectDataSourceJoinOn = "ArtifactID",
			MultipleObjectParentDataSource = "ExtendedView",
			MultipleObjectParentDataSourceJoinTo = "ArtifactID")]
		public List<Guid> Guids { get; set; }

		public ViewRef()
		{
			// Created empty so Guids is not null after either constructor. The ID constructor
			// chains here first.
			Guids = new List<Guid>();
		}

	    public ViewRef(int artifactID) : this()
	    {
	        ArtifactID = artifactID;
	    }
	}
	#endregion


}
