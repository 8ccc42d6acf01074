using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using Relativity.Kepler.Serialization;
using Relativity.Services.Exceptions;
using Relativity.Services.Objects.DataContracts;
using Relativity.Services.Objects.Extensions;
using Relativity.Services.Serialization.Foundation;

namespace Relativity.Services.Objects.Helpers
{
	/// <summary>
	/// Helper to handle conversion to the DTO locaed in DataContracts.
	/// </summary>
	public class ObjectTypeRefHelper : IObjectTypeRefHelper
	{
		/// <summary>
		/// Deserializes Expando type into corresponding DataContract class.
		/// </summary>
		/// <param name="objectTypeRef">
		/// Represents an object of type ExpandoObject
		/// </param>
		/// <returns>
		/// A instance of the ObjectTypeRef class that represents a object within Kepler WebAPI.
		/// </returns>
		public ObjectTypeRef DeserializeObjectTypeRef(object objectTypeRef)
		{
			// A ready-made reference is returned as it is, without the identifier check below.
			ObjectTypeRef temp = objectTypeRef as ObjectTypeRef;
			if (temp != null)
			{
				return temp;
			}
			
			// Defaults mean "not supplied", so absent keys are caught by the check below. Input
			// that is neither a reference nor an ExpandoObject keeps these defaults and always
			// throws.
			int artifactID = 0;
			int artifactTypeID = 0;
			List<Guid> guids = new List<Guid>();
			string name = string.Empty;
			if (objectTypeRef is ExpandoObject)
			{
				// Dynamic binding resolves the members at run time, so each one is read only after
				// its key is confirmed.
				dynamic exObj = objectTypeRef;
				if (TransformHelpers.ExpandoContainsKey(exObj, "ArtifactID"))
				{
					artifactID = TransformHelpers.ObjectAsLongToInt(exObj.ArtifactID, "ArtifactID");
				}
				
				if (TransformHelpers.ExpandoContainsKey(exObj, "ArtifactTypeID"))
				{
					artifactTypeID = TransformHelpers.ObjectAsLongToInt(exObj.ArtifactTypeID, "ArtifactTypeID");
				}
				
				if (TransformHelpers.ExpandoContainsKey(exObj, "Guids"))
				{
					guids = TransformHelpers.ObjectAsListObjectToListGuid(exObj.Guids, "Guids");
				}
				
				if (TransformHelpers.ExpandoContainsKey(exObj, nameof(DataContracts.ObjectTypeRef.Name)))
				{
					name = exObj.Name.ToString();
				}
			}

			// Ids below 1 count as missing. At least one id, the name or a GUID must be present.
			if (artifactID < 1 && artifactTypeID < 1 && string.IsNullOrEmpty(name) && (guids == null || !guids.Any()))
			{
				throw new ServiceSerializationException("Could not deserialize ObjectTypeRef");
			}

			// Only the first GUID in the list is kept.
			var result = new ObjectTypeRef
			{
				ArtifactID = artifactID,
				ArtifactTypeID = artifactTypeID,
				Guid = guids.GetOptionalGuid(),
				Name = name
			};
			return result;
		}
	}
}
