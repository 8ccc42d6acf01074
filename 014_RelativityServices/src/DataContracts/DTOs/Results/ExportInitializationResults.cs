/*
 * Holds a run GUID, a 64-bit record count and a list of field metadata.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.Field;

namespace Relativity.Services.DataContracts.DTOs.Results
{
	public class ExportInitializationResults
	{
		public Guid RunID { get; set; }

		public long RecordCount { get; set; }

		public List<FieldMetadata> FieldData { get; set; }
	}
}
