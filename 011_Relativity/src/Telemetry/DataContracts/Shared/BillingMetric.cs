/*
 * Defines per-type file size and count entries, grouped under a workspace GUID.
 */
using System;

namespace Relativity.Telemetry.DataContracts.Shared
{
	internal class FileInfoMetric
	{
		public double Size { get; set; }

		public long Count { get; set; }

		public int TypeID { get; set; }
	}

	internal class FileInfoMetricList
	{
		public Guid WorkspaceGuid { get; set; }

		public System.Collections.Generic.List<FileInfoMetric> FileData { get; set; }

		public FileInfoMetricList()
		{
			// A new list starts empty rather than null, so entries can be added without a null
			// check.
			this.FileData = new System.Collections.Generic.List<FileInfoMetric>();
		}
	}
}
