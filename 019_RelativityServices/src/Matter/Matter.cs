/*
 * Matter extends MatterRef with the client, status, audit fields, keywords and notes of a matter.
 * Each property carries DataLocation attributes naming the source 'ExtendedMatter', a column, the
 * property, a FieldType and the number 6. Reference properties carry one attribute per member they
 * fill, such as 'ArtifactID' from a WholeNumber column and 'Name' from a text column. The class is
 * marked PDVMagic and inherits ArtifactID and Name, with their own attributes, from MatterRef.
 */
namespace Relativity.Services.Matter
{
	using System;

	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;
	using Relativity.Services.Choice;
	using Relativity.Services.Client;
	using Relativity.Services.User;

	[PDVMagic]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1501")]
	public class Matter : MatterRef
	{
		/// <summary>
		/// Creates Client and Status so neither is null on a new Matter; SystemCreatedBy and
		/// SystemLastModifiedBy are not created here and stay null until assigned, while the
		/// DateTime properties hold DateTime.MinValue.
		/// </summary>
		public Matter()
		    : base()
		{
			this.Client = new ClientRef();
			this.Status = new ChoiceRef();
		}

		[DataLocation("ExtendedMatter", "Number", "Number", FieldType.FixedLengthText, 6)]
		public string Number { get; set; }

		[DataLocation("ExtendedMatter", "ClientArtifactID", "Client", FieldType.WholeNumber, 6, "ArtifactID")]
		[DataLocation("ExtendedMatter", "ClientName", "ClientName", FieldType.FixedLengthText, 6, "Name")]
		public ClientRef Client { get; set; }

		/// <summary>
		/// Status is filled from three attributes: its ArtifactID, its Name and its Guids; the
		/// third reads from 'ArtifactGuid' and also names 'ArtifactID' and the 'ExtendedMatter'
		/// column 'StatusCodeArtifactID'.
		/// </summary>
		[DataLocation("ExtendedMatter", "StatusCodeArtifactID", "Status", FieldType.WholeNumber, 6, "ArtifactID", FieldCodeTypeID = 6)]
		[DataLocation("ExtendedMatter", "StatusName", "StatusName", FieldType.FixedLengthText, 6, "Name")]
		[DataLocation("ArtifactGuid", "ArtifactGuid", "StatusGuids", 6, "Guids", "ArtifactID", "ExtendedMatter", "StatusCodeArtifactID")]
		public ChoiceRef Status { get; set; }

		[DataLocation("ExtendedMatter", "CreatedBy", "SystemCreatedBy", FieldType.WholeNumber, 6, "ArtifactID")]
		[DataLocation("ExtendedMatter", "CreatedByName", "SystemCreatedByName", FieldType.FixedLengthText, 6, "Name")]
		public UserRef SystemCreatedBy { get; set; }

		[DataLocation("ExtendedMatter", "CreatedOn", "SystemCreatedOn", FieldType.Date, 6)]
		public DateTime SystemCreatedOn { get; set; }

		[DataLocation("ExtendedMatter", "LastModifiedBy", "SystemLastModifiedBy", FieldType.WholeNumber, 6, "ArtifactID")]
		[DataLocation("ExtendedMatter", "LastModifiedByName", "SystemLastModifiedByName", FieldType.FixedLengthText, 6, "Name")]
		public UserRef SystemLastModifiedBy { get; set; }

		[DataLocation("ExtendedMatter", "LastModifiedOn", "SystemLastModifiedOn", FieldType.Date, 6)]
		public DateTime SystemLastModifiedOn { get; set; }

		[DataLocation("ExtendedMatter", "Keywords", "Keywords", FieldType.FixedLengthText, 6)]
		public string Keywords { get; set; }

		[DataLocation("ExtendedMatter", "Notes", "Notes", FieldType.LongText, 6)]
		public string Notes { get; set; }
	}
}
