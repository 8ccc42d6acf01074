/*
 * Produces a UserRef from a value that is either already a UserRef, which is returned as is, or an
 * ExpandoObject whose optional ArtifactID and Name fields build a new one.
 */
using System.Dynamic;
using Relativity.Kepler.Serialization;
using Relativity.Services.Exceptions;
using Relativity.Services.User;

namespace Relativity.Services.Serialization
{
	public class UserRefHelper : IUserRefHelper
	{
		public UserRef DeserializeUserRef(object value)
		{
			var result = value as UserRef;
			if (result == null)
			{
				int id = 0;
				string name = string.Empty;

				if (value is ExpandoObject)
				{
					dynamic dynObj = value;
					if (TransformHelpers.ExpandoContainsKey(dynObj, "ArtifactID"))
					{
						id = (int)TransformHelpers.ObjectAsLongToInt(dynObj.ArtifactID, "ArtifactID");
					}

					if (TransformHelpers.ExpandoContainsKey(dynObj, "Name"))
					{
						name = dynObj.Name.ToString() ;
					}
				}
				// Throws unless a positive ID or a non-empty name was found, so input that is not
				// an ExpandoObject always throws here.
				if (id < 1 && string.IsNullOrEmpty(name))
					throw new ServiceSerializationException("Could not deserialize UserRef");

				result = new UserRef { ArtifactID = id, Name = name };
			}
			return result;
		}
	}
}
