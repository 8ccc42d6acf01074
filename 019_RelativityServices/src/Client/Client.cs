/*
 * Describes a client with its number, status, tenancy flag, audit data, keywords and notes,
 * binding each property through DataLocation attributes to a column of an ExtendedClient source.
 * Properties of reference type carry one attribute per member they fill, linked by the shared last
 * argument naming the property. The constructor creates an empty ChoiceRef for Status, so a new
 * client starts with a non-null status whose Guids list is empty.
 */
namespace Relativity.Services.Client
{
	using System;
	using Relativity;
	using Relativity.Services.Choice;
	using Relativity.Services.Credential;
	using Relativity.Services.Field;
	using Relativity.Services.Folder;
	using Relativity.Services.Group;
	using Relativity.Services.Matter;
	using Relativity.Services.Search;
	using Relativity.Services.ServiceProxy;
	using Relativity.Services.User;
	using Relativity.Services.Workspace;
	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;

	[PDVMagic]
	public class Client : ClientRef
	{
		public Client()
		{
			this.Status = new ChoiceRef();
		}

		[DataLocation("ExtendedClient", "Number", "Number", FieldType.FixedLengthText, 5, "", "", "", "Number")]
		public string Number { get; set; }

		/// <summary>
		/// Status takes three attributes: StatusCodeArtifactID fills ArtifactID, StatusName fills
		/// Name, and a separate ArtifactGuid source, tied to ExtendedClient's StatusCodeArtifactID,
		/// fills Guids.
		/// </summary>
		[DataLocation("ExtendedClient", "StatusCodeArtifactID", "Status", FieldType.WholeNumber, 5, "ArtifactID", "", "",
			"Status", FieldCodeTypeID = 5)]

		[DataLocation("ExtendedClient", "StatusName", "StatusName", FieldType.FixedLengthText, 5, "Name", "", "",
			"Status")]

		[DataLocation("ArtifactGuid", "ArtifactGuid", "StatusGuids", 5, "Guids", "ArtifactID", "ExtendedClient",
			"StatusCodeArtifactID", "", "", "Status")]

		public ChoiceRef Status { get; set; }

		[DataLocation("ExtendedClient", "TenancyStatus", "TenancyStatus", FieldType.YesNo, 5, "", "", "",
			"TenancyStatus")]
		public bool TenancyStatus { get; set; }

		/// <summary>
		/// CreatedBy fills the user's ArtifactID and CreatedByName fills its Name.
		/// </summary>
		[DataLocation("ExtendedClient", "CreatedBy", "SystemCreatedBy", FieldType.WholeNumber, 5, "ArtifactID", "", "",
			"SystemCreatedBy")]

		[DataLocation("ExtendedClient", "CreatedByName", "SystemCreatedByName", FieldType.FixedLengthText, 5, "Name", "",
			"",
			"SystemCreatedBy")]

		public UserRef SystemCreatedBy { get; set; }

		[DataLocation("ExtendedClient", "CreatedOn", "SystemCreatedOn", FieldType.Date, 5, "", "", "", "SystemCreatedOn")]
		public DateTime SystemCreatedOn { get; set; }

		/// <summary>
		/// LastModifiedBy fills ArtifactID and LastModifiedByName fills Name.
		/// </summary>
		[DataLocation("ExtendedClient", "LastModifiedBy", "SystemLastModifiedBy", FieldType.WholeNumber, 5, "ArtifactID",
			"",
			"",
			"SystemLastModifiedBy")]

		[DataLocation("ExtendedClient", "LastModifiedByName", "SystemLastModifiedByName", FieldType.FixedLengthText, 5,
			"Name",
			"",
			"",
			"SystemLastModifiedBy")]

		public UserRef SystemLastModifiedBy { get; set; }

		[DataLocation("ExtendedClient", "LastModifiedOn", "SystemLastModifiedOn", FieldType.Date, 5, "", "", "",
			"SystemLastModifiedOn")]

		public DateTime SystemLastModifiedOn { get; set; }

		[DataLocation("ExtendedClient", "Keywords", "Keywords", FieldType.FixedLengthText, 5, "", "", "", "Keywords")]
		public string Keywords { get; set; }

		[DataLocation("ExtendedClient", "Notes", "Notes", FieldType.LongText, 5, "", "", "", "Notes")]
		public string Notes { get; set; }
	}
}
