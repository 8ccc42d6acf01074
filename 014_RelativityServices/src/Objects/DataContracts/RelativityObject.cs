namespace Relativity.Services.Objects.DataContracts
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Linq;

	/// <summary>
	/// Represents an instance of any object in the system.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class RelativityObject : IHasArtifactID, IHasIdentifyingInformation, IHasGuids, IHasName, IRelativityObject
	{
		/// <summary>
		/// The {0} placeholder receives whichever identifier was looked up: an artifact ID, a field
		/// name or a guid.
		/// </summary>
		private const string FieldNotFoundExceptionMessage = "Could not find FieldValuePair with identifier {0}";

		/// <summary>
		/// Gets or sets the reference to the parent object to which this object belongs.
		/// </summary>
		public RelativityObjectRef ParentObject { get; set; }

		/// <summary>
		/// Gets sets the name of the object. This property can be null if the object is returned from a <see cref="QueryRequest"/>
		/// since the Name field is not included by default and must be added to the array of fields to return.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets a property, including value, matching the descriptor of the specific object in the system.
		/// </summary>
		public List<FieldValuePair> FieldValues { get; set; }

		/// <summary>
		/// Gets or sets the artifact ID of the object.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets the field value pair for the given artifact ID.
		/// </summary>
		/// <param name="artifactId">The artifact ID of the object's field.</param>
		/// <returns>The field value pair corresponding to the given artifact id.</returns>
		/// <exception cref="System.Collections.Generic.KeyNotFoundException">If no field value pair exists with the given artifactId.</exception>
		[SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Indexers are implemented using a special syntax but are C# properties under the hood.")]
		public FieldValuePair this[int artifactId]
		{
			get
			{
				// A null FieldValues list gives a null pair and so a KeyNotFoundException.
				// SingleOrDefault throws InvalidOperationException if two pairs share the artifact
				// ID. A pair with a null Field throws NullReferenceException.
				FieldValuePair pair = FieldValues?.SingleOrDefault(x => x.Field.ArtifactID == artifactId);
				if (pair == null)
				{
					throw new KeyNotFoundException(string.Format(FieldNotFoundExceptionMessage, artifactId));
				}

				return pair;
			}
		}

		/// <summary>
		/// Gets the field value pair for the given field name.
		/// </summary>
		/// <param name="fieldName">The name of the object's field.</param>
		/// <returns>The field value pair corresponding to the given field name.</returns>
		/// <exception cref="System.Collections.Generic.KeyNotFoundException">If no field value pair exists with the given name.</exception>
		[SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Indexers are implemented using a special syntax but are C# properties under the hood.")]
		public FieldValuePair this[string fieldName]
		{
			get
			{
				// The match ignores case, so fields named "Name" and "name" count as duplicates
				// and make SingleOrDefault throw. A field with a null Name throws
				// NullReferenceException.
				FieldValuePair pair = FieldValues?.SingleOrDefault(x => x.Field.Name.Equals(fieldName, StringComparison.InvariantCultureIgnoreCase));
				if (pair == null)
				{
					throw new KeyNotFoundException(string.Format(FieldNotFoundExceptionMessage, fieldName));
				}

				return pair;
			}
		}

		/// <summary>
		/// Gets the field value pair for the given guid.
		/// </summary>
		/// <param name="guid">The guid of the object's field.</param>
		/// <returns>The field value pair corresponding to the given guid.</returns>
		/// <exception cref="System.Collections.Generic.KeyNotFoundException">If no field value pair exists with the given guid.</exception>
		[SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods", Justification = "Indexers are implemented using a special syntax but are C# properties under the hood.")]
		public FieldValuePair this[Guid guid]
		{
			get
			{
				// A pair matches when its field's Guids list contains the guid. A field with a
				// null Guids list throws, and two matching fields make SingleOrDefault throw.
				FieldValuePair pair = FieldValues?.SingleOrDefault(x => x.Field.Guids.Contains(guid));
				if (pair == null)
				{
					throw new KeyNotFoundException(string.Format(FieldNotFoundExceptionMessage, guid));
				}

				return pair;
			}
		}

		/// <summary>
		/// Checks whether a field value pair at the given artifact ID exists for the object.
		/// </summary>
		/// <param name="artifactId">The artifact ID of the field to search for.</param>
		/// <returns>True if the field value pair exists; otherwise, false.</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "This is a FieldValuePair existence check method, and not a property.")]
		public bool FieldValuePairExists(int artifactId)
		{
			// Any stops at the first match, so duplicates return true here even though the int
			// indexer throws for them. A null FieldValues list gives false.
			return FieldValues?.Any(x => x.Field.ArtifactID == artifactId) ?? false;
		}

		/// <summary>
		/// Checks whether a field value pair for the given field name exists for the object.
		/// </summary>
		/// <param name="fieldName">The name of the field to search for.</param>
		/// <returns>True if the field value pair exists; otherwise, false.</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "This is a FieldValuePair existence check method, and not a property.")]
		public bool FieldValuePairExists(string fieldName)
		{
			// The name is compared ignoring case, as in the string indexer. A field with a null
			// Name throws NullReferenceException.
			return FieldValues?.Any(x => x.Field.Name.Equals(fieldName, StringComparison.InvariantCultureIgnoreCase)) ?? false;
		}

		/// <summary>
		/// Checks whether a field value pair for the given guid exists for the object.
		/// </summary>
		/// <param name="guid">The guid of the field to search for.</param>
		/// <returns>True if the field value pair exists; otherwise, false.</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "This is a FieldValuePair existence check method, and not a property.")]
		public bool FieldValuePairExists(Guid guid)
		{
			// Returns false when FieldValues is null. A field with a null Guids list throws.
			return FieldValues?.Any(x => x.Field.Guids.Contains(guid)) ?? false;
		}

		/// <summary>
		/// Gets or sets the guids of the object.
		/// </summary>
		[SuppressMessage("Relativity.CodeQuality", "RELA2010: Data Transfer Objects (DTOs) cannot have Inline or Explicit instantiations", Justification = "This warning does not apply to client side implementation")]
		public List<Guid> Guids { get; set; } = new List<Guid>();
	}
}
