/*
 * Fills a FieldRef from a dynamically parsed ExpandoObject. Each of four properties is read from
 * its PascalCase or camelCase key, and the PascalCase key wins when both exist. Absent keys leave
 * that property unchanged.
 */
namespace Relativity.Services.Objects.Helpers
{
	using System;
	using Relativity.Kepler.Serialization;
	using Relativity.Services.Objects.Extensions;
    using System.Collections.Generic;
    using System.Dynamic;

	internal class FieldRefHelper
	{
		internal static void SetFieldRef(ExpandoObject expando, Relativity.Services.Objects.DataContracts.FieldRef fieldRef, string fieldName)
		{
			dynamic eo = expando;

			// The eight accepted spellings, both casings of each key, are checked together before
			// any property is read.
			TransformHelpers.DoesOneOfTheseKeysExist(expando, new List<String>() { "ArtifactID", "Guids", "ViewFieldID", "Name", "artifactID", "guids", "viewFieldID", "name" }, true);

			if (TransformHelpers.ExpandoContainsKey(expando, "ArtifactID"))
			{
				// The label is fieldName plus the property, so "Owner" gives "Owner.ArtifactID"
				// whichever casing matched.
				fieldRef.ArtifactID = TransformHelpers.ObjectAsLongToInt(eo.ArtifactID, string.Format("{0}.ArtifactID", fieldName));
			}
			else if (TransformHelpers.ExpandoContainsKey(expando, "artifactID"))
			{
				fieldRef.ArtifactID = TransformHelpers.ObjectAsLongToInt(eo.artifactID, string.Format("{0}.ArtifactID", fieldName));
			}

			if (TransformHelpers.ExpandoContainsKey(expando, "ViewFieldID"))
			{
				fieldRef.ViewFieldID = TransformHelpers.ObjectAsLongToInt(eo.ViewFieldID, string.Format("{0}.ViewFieldID", fieldName));
			}
			else if (TransformHelpers.ExpandoContainsKey(expando, "viewFieldID"))
			{
				fieldRef.ViewFieldID = TransformHelpers.ObjectAsLongToInt(eo.viewFieldID, string.Format("{0}.ViewFieldID", fieldName));
			}

			if (TransformHelpers.ExpandoContainsKey(expando, "Guids"))
			{
				// The converted Guid list is collapsed into the single Guid property.
				fieldRef.Guid = GuidListExtensions.GetOptionalGuid(TransformHelpers.ObjectAsListObjectToListGuid(eo.Guids, string.Format("{0}.Guids", fieldName)));
			}
			else if (TransformHelpers.ExpandoContainsKey(expando, "guids"))
			{
				fieldRef.Guid = GuidListExtensions.GetOptionalGuid(TransformHelpers.ObjectAsListObjectToListGuid(eo.guids, string.Format("{0}.Guids", fieldName)));
			}

			if (TransformHelpers.ExpandoContainsKey(expando, "Name"))
			{
				// Name is copied as is, with no conversion.
				fieldRef.Name = eo.Name;
			}
			else if (TransformHelpers.ExpandoContainsKey(expando, "name"))
			{
				fieldRef.Name = eo.name;
			}
		}
	}

}
