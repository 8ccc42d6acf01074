namespace Relativity.Services.Serialization
{
	using System;
	using System.Collections.Generic;
	using System.Dynamic;
	using System.Linq;

	using Relativity.Kepler.Serialization;
	using Relativity.Services.ObjectTypeReference;

	/// <summary>
	/// Contains helper methods for managing ObjectTypeRef .
	/// </summary>
	public class ObjectTypeRefHelper : IObjectTypeRefHelper
	{
		/// <summary>
		/// Converts a deserialized value to an ObjectTypeRef.
		/// </summary>
		/// <param name="objectTypeRef">
		/// The value to convert, either an ObjectTypeRef or an ExpandoObject.
		/// </param>
		/// <returns>
		/// The <see cref="ObjectTypeRef"/>.
		/// </returns>
		public ObjectTypeRef DeserializeObjectTypeRef(object objectTypeRef)
		{
			// DTOs already work, because their serialized form is deserialized properly
			// We only need to handle building the serialized equivalent if it happens to be in an ExpandoObject
			var objectType = objectTypeRef as ObjectTypeRef;
			// A value that is already an ObjectTypeRef is returned as the same instance,
			// unchecked.
			if (objectType == null)
			{
				// We need to convert it to a known object
				int artifactTypeId = 0;
				// Zero means "not supplied"; the check below also treats negative ids as absent.
				int descriptorArtifactTypeId = 0;
				List<Guid> guids = new List<Guid>();
				string name = string.Empty;
				
				// Any other input, null included, keeps the defaults and so reaches the exception
				// below.
				if (objectTypeRef is ExpandoObject)
				{
					// Keys are checked first because reading a missing member from an
					// ExpandoObject through dynamic throws a binder exception.
					if (TransformHelpers.ExpandoContainsKey((dynamic) objectTypeRef, "ArtifactID"))
					{
						// Throws if we can't convert
						artifactTypeId = TransformHelpers.ObjectAsLongToInt(((dynamic) objectTypeRef).ArtifactID, "ArtifactID");
					}
					if (TransformHelpers.ExpandoContainsKey((dynamic) objectTypeRef, "DescriptorArtifactTypeID"))
					{
						// Throws if we can't convert
						descriptorArtifactTypeId = TransformHelpers.ObjectAsLongToInt(((dynamic) objectTypeRef).DescriptorArtifactTypeID, "DescriptorArtifactTypeID");
					}
					if (TransformHelpers.ExpandoContainsKey((dynamic) objectTypeRef, "Guids"))
					{
						// Throws if we can't convert
						guids = TransformHelpers.ObjectAsListObjectToListGuid(((dynamic) objectTypeRef).Guids, "Guids");
					}
					// Any value counts as a name once converted to text, so a number becomes its
					// string form.
					if (TransformHelpers.ExpandoContainsKey((dynamic) objectTypeRef, "Name"))
					{
						// Throws if we can't convert
						name = ((dynamic) objectTypeRef).Name.ToString();
					}
				}

				// An Artifact ID, descriptor type ID, name or GUID is required to deserialize this thing
				if (artifactTypeId <= 0 && descriptorArtifactTypeId <= 0 && string.IsNullOrEmpty(name))
				{
					// With no positive id, no positive descriptor type id and no name, at least
					// one GUID is required, or the input is rejected.
					if (!(guids != null && guids.Any()))
					{
						throw new Services.Exceptions.ServiceSerializationException(
							"Could not deserialize ObjectTypeRef");
					}
				}

				objectType = new ObjectTypeRef
				{
					ArtifactID = artifactTypeId,
					DescriptorArtifactTypeID = descriptorArtifactTypeId,
					Guids = guids.ToArray(),
					Name = name
				};
			}

			return objectType;
		}
	}
}
