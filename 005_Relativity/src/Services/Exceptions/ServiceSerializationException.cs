using System;
using System.Diagnostics.CodeAnalysis;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	/// <summary>
	/// Exception for errors while serializing or deserializing.
	/// </summary>
	[FaultCode(HttpStatusCode.BadRequest)]
	[Serializable]
	public class ServiceSerializationException : ServiceException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceSerializationException"/> class.
		/// </summary>
		/// <param name="id">ID of the exception.</param>
		/// <param name="detailedMessageArguments">Additional arguments used with the message.</param>
		public ServiceSerializationException(
			ServiceSerializationExceptionID id,
			params string[] detailedMessageArguments)
		{
			// No message is passed to the base constructor, so Message holds the default text; the
			// ID and the arguments are what carry the detail for this failure. Code that builds a
			// readable message needs both of them.
			this.ID = id;
			// The array is stored as given, with no copy and no null check. Calling with no extra
			// arguments stores an empty array. Passing an explicit null stores null, so readers
			// should check before indexing. The placeholders in each ID's message, {0} to {5}, are
			// filled from this array by position. For example, FIELD_INVALID_OR_MISSING_DATA uses
			// five placeholders, so it expects five arguments, starting with the field name.
			this.DetailedMessageArgument = detailedMessageArguments;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceSerializationException"/> class.
		/// </summary>
		public ServiceSerializationException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceSerializationException"/> class.
		/// </summary>
		/// <param name="message">The message purpose of the exception.</param>
		public ServiceSerializationException(string message) : base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceSerializationException"/> class.
		/// </summary>
		/// <param name="message">The message purpose of the exception.</param>
		/// <param name="innerException">The inner exception.</param>
		public ServiceSerializationException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ServiceSerializationException"/> class.
		/// </summary>
		/// <param name="info">The info.</param>
		/// <param name="context">The context.</param>
		protected ServiceSerializationException(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// An id used to look up more details about the request that failed.
		/// </summary>
		public ServiceSerializationExceptionID ID { get; set; }

		/// <summary>
		/// Gets details about the request that failed.
		/// </summary>
		public string[] DetailedMessageArgument { get; private set; }

		/// <summary>
		/// List of Serialization Exception IDs.
		/// </summary>
		public enum ServiceSerializationExceptionID
		{
			/// <summary>
			/// Body cannot be empty - it must contain one artifact. 
			/// </summary>
			BODY_CANNOT_BE_EMPTY_IT_MUST_CONTAIN_ONE_ARTIFACT,

			/// <summary>
			/// Body must be valid JSON.
			/// </summary>
			BODY_MUST_BE_VALID_JSON,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is invalid or missing data.
			/// </summary>
			FIELD_INVALID_OR_MISSING_DATA,

			/// <summary>
			/// Field data for artifact {0}{1}{2}{3} is invalid - it must be valid JSON in a collection.
			/// </summary>
			FIELD_COLLECTION_INVALID_NOT_A_JSON_ARRAY,

			/// <summary>
			/// Field data {0} has an integer value {1} out of range.
			/// </summary>
			JSON_VALUE_HAS_INTEGER_OUT_OF_RANGE_FMT,

			/// <summary>
			/// Field data collection items must have a value property.
			/// </summary>
			FIELDS_COLLECTION_ITEM_INVALID_VALUE,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is attempting to update a single value with a list of values. The field value object has an invalid update behavior {5}.
			/// </summary>
			INVALID_FIELD_DATA_VALUE_LIST_WITH_INVALID_UPDATE_BEHAVIOR,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is attempting to update a single value with a list of values. The field value object is missing the required propertys [$values, $type and $behavior].
			/// </summary>
			INVALID_FIELD_DATA_VALUE_LIST_CONTAINS_BEHAVIOR_WITHOUT_A_JARRAY,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is attempting to update a single value with a list of values. The field value object has multiple update behaviors {5}.
			/// </summary>
			INVALID_FIELD_DATA_VALUE_LIST_WITH_MULTIPLE_UPDATE_BEHAVIORS,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is a multi-object field and does not support update behavior {5}.
			/// </summary>
			INVALID_FIELD_DATA_MULTI_OBJECT_FIELD_WITH_UPDATE_BEHAVIOR,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} has a JSON array value but we could not determine the intent.
			/// </summary>
			INVALID_FIELD_DATA_COULD_NOT_DETERMINE_INTENT_OF_JARRAY,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is a multi-object field and the JSON array must only contain string representations of guids.
			/// </summary>
			INVALID_FIELD_DATA_JARRAY_NOT_ALL_STRINGS,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is missing one or more required properties [$artifactId, $guid, $guids].
			/// </summary>
			FIELD_VALUE_FOR_OBJECT_IS_MISSING_REQUIRED_PROPERTY,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is invalid or missing data.
			/// </summary>
			FIELD_INVALID_OR_MISSING_DATA_SINGLEOBJECT,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} has a multi-object field and the JSON array contains one or more items that are not objects.
			/// </summary>
			INVALID_FIELD_DATA_AN_ITEM_IN_A_FIELD_VALUE_JARRAY_IS_NOT_A_JOBJECT,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} is missing one or more required identifying properties [$artifactId, $guid or $guids].
			/// </summary>
			FIELD_VALUE_FOR_OBJECT_IS_MISSING_ARIFACTID_OR_GUIDS,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} should not be supplied and is not a field that currently supports update behaviors. Users and Groups are fields that should have their associations updated via $relationalUpdate.
			/// </summary>
			INVALID_FIELD_NAME_WHERE_USERS_OR_GROUPS_WERE_EXPECTED,

			/// <summary>
			/// Field '{0}' on artifact {1}{2}{3}{4} does not exist. Check that it has a field name and not just a display name.
			/// </summary>
			FIELD_INVALID,

			/// <summary>
			/// Exception object must be populated JSON. 
			/// </summary>
			EXCEPTION_OBJECT_MUST_BE_POPULATED,

			/// <summary>
			/// Parameter list is not valid JSON.
			/// </summary>
			EXCEPTION_INVALID_PARAMETER_LIST
		}
	}
}
