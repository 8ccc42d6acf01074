namespace Relativity.Services.Interfaces.ObjectType.Models
{
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Represents the object type being created or updated.
	/// </summary>
	public class ObjectTypeRequest
	{
		/// <summary>
		/// Gets or sets the name of the new object type.
		/// </summary>
		public string Name
		{
			get; set;
		}

		/// <summary>
		/// Gets or sets the object type setting and the associated parent object type.
		/// <para>
		/// For all object types with a setting value different than <see cref="ObjectTypeIdentifier"/> value - i.e. <see cref="ObjectTypeIdentifier.None"/>, <see cref="ObjectTypeIdentifier.Document"/>, <see cref="ObjectTypeIdentifier.Case"/> -
		/// the parent object type and the object type in case must be the same.
		/// </para>
		/// </summary>
		public Securable<ObjectTypeIdentifier> ParentObjectType
		{
			// Securable allows a parent the caller cannot see to be passed back marked Secured
			// instead of being dropped.
			get; set;
		}

		/// <summary>
		/// Gets or sets whether or not this object type is copied to child cases automatically on create.
		/// </summary>
		public bool CopyInstancesOnCaseCreation
		{
			// The two copy flags are independent: one applies at case creation, the other when a
			// parent instance is copied.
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
		/// If this flag is turned off then no snapshot auditing record will be save. Only meta audit record will be created with
		/// no deleted value info.
		/// </para>
		/// </summary>
		public bool EnableSnapshotAuditingOnDelete
		{
			// Turning this off still writes a meta audit record, but it holds no deleted values.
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
		/// When set to null, does not affect what is saved in the database for what Relativity should be doing.
		/// </summary>
		public bool? UseRelativityForms
		{
			// Nullable on purpose: null leaves the stored setting untouched, whereas false would
			// overwrite it.
			get; set;
		}

		/// <summary>
		/// Gets or sets the object IDs of the Relativity Application(s) that will control download handler behavior for file fields of this type
		/// </summary>
		public List<ObjectIdentifier> RelativityApplications
		{
			// Plain identifiers only; the response returns these as a SecurableList of displayable
			// identifiers.
			get; set;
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
