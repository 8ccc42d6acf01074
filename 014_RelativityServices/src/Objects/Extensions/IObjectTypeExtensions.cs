namespace Relativity.Services.Objects.Extensions
{
	using System;
	using System.Linq;
	using Relativity.Services.Objects.DataContracts;

	/// <summary>
	/// Extension methods for the <see cref="IObjectType"/> interface.
	/// </summary>
	public static class IObjectTypeExtensions
	{
		/// <summary>
		/// Determines whether a specified IObjectType is identified by the Guid property, or else the Guids property.
		/// </summary>
		/// <param name="objectType">The object type to check.</param>
		/// <returns>true if the object type is identified by the Guid property, or else the Guids property.; otherwise, false.</returns>
		public static bool IsIdentifiedByGuid(this IObjectType objectType)
		{
			IHasGuid objHasGuid = objectType as IHasGuid;
			IHasGuids objHasGuids = objectType as IHasGuids;
			// A null Guids list counts as no guids. The result is true if either interface
			// supplies a guid.
			return (objHasGuids?.Guids?.Any() ?? false) || objHasGuid?.Guid != null;
		}

		/// <summary>
		/// Gets a specified IObjectType's guid value.
		/// </summary>
		/// <param name="objectType">The object type to get the guid from.</param>
		/// <returns>The IObjectType's guid value.</returns>
		public static Guid GetGuid(this IObjectType objectType)
		{
			IHasGuid objHasGuid = objectType as IHasGuid;
			IHasGuids objHasGuids = objectType as IHasGuids;

			Guid objGuid = Guid.Empty;
			if (objHasGuid != null)
			{
				// Value throws InvalidOperationException when Guid is null. Check
				// IsIdentifiedByGuid before calling this method.
				objGuid = objHasGuid.Guid.Value;
			}

			// A type that implements both interfaces gets its first Guids entry, which overwrites
			// the single Guid.
			if (objHasGuids != null)
			{
				// First throws if Guids is empty, and a null list throws too.
				objGuid = objHasGuids.Guids.First();
			}

			// The result is Guid.Empty when the type implements neither interface.
			return objGuid;
		}
	}
}
