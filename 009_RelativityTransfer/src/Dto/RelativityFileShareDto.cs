/*
 * Carries one file share record read from the database, and its constructor resets every property
 * to zero, null or an empty Guid.
 */
using System;

namespace Relativity.Transfer.Dto
{
	/// <summary>
	/// Used to deserialize Transfer File Share objects from Relativity ARM DB.
	/// </summary>
	internal class RelativityFileShareDto
	{
		public RelativityFileShareDto()
		{
			ArtifactId = 0;
			DocRoot = null;
			Error = null;
			Name = null;
			NodeCredential = null;
			// Guid is a value type and cannot be null, so Guid.Empty serves as its unset value.
			NodeId = Guid.Empty;
			TransferCredential = null;
			TransferUser = null;
			UncPath = null;
		}

		public int ArtifactId { get; set; }

		public string DocRoot { get; set; }

		public string Error { get; set; }

		public string Name { get; set; }

		public Credential NodeCredential { get; set; }

		public Guid NodeId { get; set; }

		public Credential TransferCredential { get; set; }

		public string TransferUser { get; set; }

		public string UncPath { get; set; }
	}
}
