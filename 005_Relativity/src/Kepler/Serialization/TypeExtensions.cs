using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Kepler.Serialization
{
	public static class TypeExtensions
	{
		/*
		 * Get a list of the the <T> types that the serializer supports.  
		 * It needs to be able to generically serialize for a single <T>
		 */
		public static List<Type> GetModelSerializerTypeArgs(this Type serializerType)
		{
			// A serializer that implements IModelSerializer<> for several types yields one entry
			// per type argument.
			var models = serializerType.GetInterfaces().Where(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IModelSerializer<>));
			if (models.Count() == 0)
			{
				// Thrown when no closed IModelSerializer<> interface is implemented.
				throw new Exception("IModelSerializer does not also implement IModelSerializer<>");
			}
			return models.Select(x => x.GetGenericArguments()[0]).ToList();
		}
	}
}
