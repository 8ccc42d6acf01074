/*
 * Lets an IModelSerializer instance list its model types by running the Type extension on its
 * runtime type.
 */
using System;
using System.Collections.Generic;

namespace Relativity.Kepler.Serialization
{
	public static class IModelSerializerExtensions
	{
		public static List<Type> GetModelSerializerTypeArgs(this IModelSerializer serializer)
		{
			return serializer.GetType().GetModelSerializerTypeArgs();
		}
	}
}
