namespace Relativity.Services.Interfaces.ObjectType.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Represents the object type to be returned to the user.
	/// </summary>
	public class ObjectTypeResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the object type's ArtifactTypeID
		/// </summary>
		public int ArtifactTypeID
		{
			// ArtifactTypeID is separate from the ArtifactID inherited from
			// DisplayableObjectIdentifier.
			get; set;
		}

		/// <summary>
		/// Gets or sets the object type’s settings and associated parent object type.
		/// For all object types with a setting value different than <see cref="ObjectTypeIdentifier"/> value - i.e. if <see cref="ObjectTypeIdentifier.None"/>, <see cref="ObjectTypeIdentifier.Document"/>, <see cref="ObjectTypeIdentifier.Case"/> -
		/// the parent object type and the object type in case are the same.
		/// </summary>
		public Securable<ObjectTypeIdentifier> ParentObjectType
		{
			// Securable: when Secured is true the parent is hidden from the caller and Value
			// should not be used.
			get; set;
		}

		/// <summary>
		/// Gets or sets whether or not this object type is copied to child cases automatically on create.
		/// </summary>
		public bool CopyInstancesOnCaseCreation
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets whether or not this object type is copied to child cases when the parent instance is copied in RSP.
		/// </summary>
		public bool CopyInstancesOnParentCopy
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a flag that enables snapshot auditing for this object type.
		/// <para>
		/// If this flag is turned off then no snapshot auditing record will be saved. Only meta audit record will be created with no deleted value info.
		/// </para>
		/// </summary>
		public bool EnableSnapshotAuditingOnDelete
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a flag that determines if this object type is a dynamic object or not.
		/// </summary>
		public bool IsDynamic
		{
			// The flags from IsDynamic through IsViewEnabled appear only on the response;
			// ObjectTypeRequest has no matching setters.
			get; set;
		}

		/// <summary>
		/// Gets or sets a flag that determines if this object type is a system object or not.
		/// </summary>
		public bool IsSystem
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a flag that determines if this object type is extensible or not.
		/// </summary>
		public bool IsExtensible
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a flag that determines if this object type is viewable or not.
		/// </summary>
		public bool IsViewEnabled
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether persistent lists are enabled for the object type.
		/// </summary>
		public bool PersistentListsEnabled
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether pivot is enabled for the object type.
		/// </summary>
		public bool PivotEnabled
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether sampling is enabled for the object type.
		/// </summary>
		public bool SamplingEnabled
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether the object type uses Relativity forms.
		/// If null, follow system default.
		/// </summary>
		public bool? UseRelativityForms
		{
			// Null here means the system default is followed, not false.
			get; set;
		}

		/// <summary>
		/// Gets or sets the total storage of user defined fields associated with this object type.
		/// </summary>
		public int FieldByteUsage
		{
			// A byte total held in an int.
			get; set;
		}

		/// <summary>
		/// Gets or sets the Relativity Application(s) that will control download handler behavior for file fields of this type
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> RelativityApplications
		{
			// A SecurableList, so some applications may be hidden from the caller. Only
			// ViewableItems is usable when mapping back to a request.
			get; set;
		}

		/// <summary>
		/// Gets or sets the created on date.
		/// </summary>
		public DateTime CreatedOn
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the created by user value.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the last modified by user.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the last modified on date.
		/// </summary>
		public DateTime LastModifiedOn
		{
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

		/// <summary>
		/// Gets or sets the meta property.
		/// </summary>
		public Meta Meta
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets a list of Actions for this resource.
		/// </summary>
		public List<Action> Actions
		{
			get;
			set;
		}
	}
}
