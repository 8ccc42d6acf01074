/*
 * Turns a loosely typed value into a FileRef: an existing FileRef is returned unchanged, while an
 * ExpandoObject is read for a file id, a file name and an uploaded-file GUID, each accepted under
 * several key casings. Any other input, or an expando yielding neither a positive id nor a name,
 * raises a ServiceSerializationException.
 */
using System;
using System.Dynamic;

using Relativity.Kepler.Serialization;
using Relativity.Services.Exceptions;
using Relativity.Services.Files;

namespace Relativity.Services.Serialization
{
	/// <summary>
	/// Represents a converter for Relativity <see cref="FileRef" /> in relativity objects.
	/// </summary>
	public class FileRefHelper : IFileRefHelper
	{
		/// <inheritdoc/>
		public FileRef DeserializeFileRef(object value)
		{
			FileRef result = value as FileRef;

			if (result == null)
			{
				int fileId = 0;
				string filename = string.Empty;
				Guid? guid = null;
				
				if (value is ExpandoObject)
				{
					dynamic source = value;

					// These will be the Kepler JSON forms.
					if (TransformHelpers.ExpandoContainsKey( source, "fileId" ))
					{
						// Only the first matching casing is read, so an expando holding both
						// fileId and FileId uses fileId.
						fileId = TransformHelpers.ObjectAsLongToInt( source.fileId, "fileId" );
					}
					else if (TransformHelpers.ExpandoContainsKey( source, "FileId" ))
					{
						fileId = TransformHelpers.ObjectAsLongToInt( source.FileId, "FileId" );
					}
					else if (TransformHelpers.ExpandoContainsKey( source, "FileID" ))
					{
						fileId = TransformHelpers.ObjectAsLongToInt( source.FileID, "FileID" );
					}

					if (TransformHelpers.ExpandoContainsKey( source, "fileName" ))
					{
						filename = source.fileName.ToString();
					}
					else if (TransformHelpers.ExpandoContainsKey( source, "FileName" ))
					{
						filename = source.FileName.ToString();
					}
					else if (TransformHelpers.ExpandoContainsKey( source, "Filename" ))
					{
						filename = source.Filename.ToString();
					}

					if (TransformHelpers.ExpandoContainsKey( source, "uploadedFileGuid" ))
					{
						Guid storedGuid;

						// A null or empty GUID value leaves guid null, but a non-empty value that
						// is not GUID text makes the Guid constructor throw a FormatException.
						if (
							!string.IsNullOrEmpty( Convert.ToString( (object) source.uploadedFileGuid ) ))
						{
							storedGuid = new Guid(source.uploadedFileGuid.ToString());
							guid = storedGuid;
						}
					}
					else if (TransformHelpers.ExpandoContainsKey( source, "UploadedFileGuid" ))
					{
						Guid storedGuid;

						if (
							!string.IsNullOrEmpty( Convert.ToString( (object) source.UploadedFileGuid ) ))
						{
							storedGuid = new Guid( source.UploadedFileGuid.ToString() );
							guid = storedGuid;
						}
					}
				}
				
				// Either field alone is enough: id 0 with name "a.txt" passes, and id 5 with no
				// name passes, but id 0 or -1 with no name throws.
				if (fileId < 1 && filename.Equals( string.Empty ))
				{
					throw new ServiceSerializationException("Could not deserialize a valid FileRef");
				}

				result = new FileRef
						{
							FileID = fileId,
							Filename = filename,
							UploadedFileGuid = guid
						};
			}

			return result;
		}
	}
}
