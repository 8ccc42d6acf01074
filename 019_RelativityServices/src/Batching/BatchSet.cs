/*
 * Extends a batch set reference with auto-batch settings and progress, data source, prefix, size,
 * securable fields, keywords, notes and creation and modification data.
 */
namespace Relativity.Services.Batching
{
	using System;

	using Relativity.Services.Folder;
	using Relativity.Services.Objects.DataContracts;
	using Relativity.Services.User;

	public class BatchSet : BatchSetRef, IArtifact
	{
		public AutoBatchSettings AutoBatchSettings { get; set; }

		public AutoBatchProgress AutoBatchStatus { get; set; }

		public DataSource DataSource { get; set; }

		public string BatchPrefix { get; set; }

		/// <summary>
		/// BatchUnitField, FamilyField and ReviewedField are SecurableField values, so Secure can
		/// blank each one's IDs, GUIDs and name.
		/// </summary>
		public SecurableField BatchUnitField { get; set; }

		public SecurableField FamilyField { get; set; }

		public SecurableField ReviewedField { get; set; }

		public int BatchSize { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public UserRef CreatedBy { get; set; }

		public DateTime CreatedOn { get; set; }

		public UserRef LastModifiedBy { get; set; }

		public DateTime LastModifiedOn { get; set; }
	}
}
