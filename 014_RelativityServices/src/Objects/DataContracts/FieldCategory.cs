using System;

namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// The numeric values are part of the service contract, so existing members must keep their
	/// numbers and new ones take unused values.
	/// </summary>
	public enum FieldCategory
    {
		Generic = 0,

		FullText = 1,

		Identifier = 2,

		Reflected = 3,

		Comments = 4,

		Relational = 5,

		ProductionMarker = 6,

		AutoCreate = 7,

		FileSize = 8,

		FolderName = 9,

		/// <summary>
		/// Not to be returned from QueryAsync, or used in searching.  Fields of this type should not be read or written
		/// and are present to allow you to do Relativity Object Model Diff.
		/// </summary>
		FileInfo = 10,

		ParentArtifact = 11,

		MarkupSetMarker = 12,

		GenericSystem = 13,

		MultiReflected = 14,

		Batch = 15,
	}
}
