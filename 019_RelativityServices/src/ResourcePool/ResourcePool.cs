/*
 * ResourcePool extends ResourcePoolRef with client, audit, keyword, notes and access control list
 * fields, each mapped by DataLocation attributes to 'ExtendedResourceGroup' columns. Reference
 * properties carry one attribute per member they fill, 'ArtifactID' from a WholeNumber column and
 * 'Name' from a text column, and pass -1 where the plain fields pass nothing. The class is marked
 * PDVMagic.
 */
namespace Relativity.Services.ResourcePool
{
	using System;

	using Relativity.Kepler.Services;
	using FieldType = Relativity.Services.Objects.DataContracts.FieldType;
	using Relativity.Services.Client;
	using Relativity.Services.User;

	[PDVMagic]
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1501")]
	public class ResourcePool : ResourcePoolRef
	{
		/// <summary>
		/// Only Client is created; SystemCreatedBy and SystemLastModifiedBy stay null until
		/// assigned, and the DateTime properties hold DateTime.MinValue.
		/// </summary>
		public ResourcePool()
		    : base()
		{
			this.Client = new ClientRef();
		}

		[DataLocation("ExtendedResourceGroup", "ClientArtifactID", "Client", FieldType.WholeNumber, -1, "ArtifactID")]
		[DataLocation("ExtendedResourceGroup", "ClientName", "ClientName", FieldType.FixedLengthText, -1, "Name")]
		public ClientRef Client { get; set; }

		[DataLocation("ExtendedResourceGroup", "CreatedBy", "SystemCreatedBy", FieldType.WholeNumber, -1, "ArtifactID")]
		[DataLocation("ExtendedResourceGroup", "CreatedByName", "SystemCreatedByName", FieldType.FixedLengthText, -1, "Name")]
		public UserRef SystemCreatedBy { get; set; }

		[DataLocation("ExtendedResourceGroup", "CreatedOn", "SystemCreatedOn", FieldType.Date)]
		public DateTime SystemCreatedOn { get; set; }

		[DataLocation("ExtendedResourceGroup", "LastModifiedBy", "SystemLastModifiedBy", FieldType.WholeNumber, -1, "ArtifactID")]
		[DataLocation("ExtendedResourceGroup", "LastModifiedByName", "SystemLastModifiedByName", FieldType.FixedLengthText, -1, "Name")]
		public UserRef SystemLastModifiedBy { get; set; }

		[DataLocation("ExtendedResourceGroup", "LastModifiedOn", "SystemLastModifiedOn", FieldType.Date)]
		public DateTime SystemLastModifiedOn { get; set; }

		[DataLocation("ExtendedResourceGroup", "Keywords", "Keywords", FieldType.FixedLengthText)]
		public string Keywords { get; set; }

		[DataLocation("ExtendedResourceGroup", "Notes", "Notes", FieldType.LongText)]
		public string Notes { get; set; }

		/// <summary>
		/// AccessControlListID is a plain int, so an unset value reads as 0.
		/// </summary>
		[DataLocation("ExtendedResourceGroup", "AccessControlListID", "AccessControlListID", FieldType.WholeNumber)]
		public int AccessControlListID { get; set; }		
	}
}
