using System;
using System.Runtime.Serialization;
using Relativity.Services.Exceptions;
using Relativity.Services.ResourceServer;

namespace Relativity.Services.Security.Http.Exceptions
{
	/// <summary>
	/// 	Trying to save login profile with duplicate subject exception.
	/// </summary>
	[Serializable]
	public class DuplicateSubjectException : Exception
	{
		/// <summary>
		/// Used when no subject is known; it has no placeholder and is shown unchanged.
		/// </summary>
		private const string UNSPECIFIED_DUPLICATE_SUBJECT_ERROR = "Saving this login profile would result in duplicate subject(s) for an existing provider. Please choose a different subject(s).";

		/// <summary>
		/// The {0} placeholder is filled only by the Message override; base.Message keeps the raw
		/// template text.
		/// </summary>
		private const string DUPLICATE_SUBJECT_ERROR = "Saving this login profile would result in duplicate subject(s) ('{0}') for an existing provider. Please choose a different subject.";

		/// <summary>
		/// Tells Message whether to format the template with _duplicateSubject or return the base
		/// message as is.
		/// </summary>
		private readonly bool _specified;

		private readonly string _duplicateSubject;

		/// <summary>
		/// Initializes a new instance of the <see cref="DuplicateSubjectException"/> type.
		/// </summary>
		public DuplicateSubjectException() : base(UNSPECIFIED_DUPLICATE_SUBJECT_ERROR)
		{
			_specified = false;
			// Set to empty rather than left null, so this instance always has a non-null subject.
			_duplicateSubject = String.Empty;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DuplicateSubjectException"/> type.
		/// </summary>
		/// <param name="duplicateSubject">
		/// Not accepted for creation login profile duplicate subject value.
		/// </param>
		public DuplicateSubjectException(string duplicateSubject) : base(DUPLICATE_SUBJECT_ERROR)
		{
			_specified = true;
			// A null subject is accepted and formats as an empty string inside the quotes.
			_duplicateSubject = duplicateSubject;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DuplicateSubjectException"/> type.
		/// </summary>
		/// <param name="duplicateSubject">
		/// Not accepted for creation login profile duplicate subject value.
		/// </param>
		/// <param name="innerException">
		/// The inner Http load exception.
		/// </param>
		public DuplicateSubjectException(string duplicateSubject, Exception innerException) : base(DUPLICATE_SUBJECT_ERROR, innerException)
		{
			_specified = true;
			_duplicateSubject = duplicateSubject;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DuplicateSubjectException"/> class.
		/// </summary>
		/// <param name="info"><see cref="SerializationInfo"/></param>
		/// <param name="context">StreamingContext representing the <see cref="StreamingContextStates"/>.</param>
		public DuplicateSubjectException(SerializationInfo info, StreamingContext context): base (info, context)
		{
			// Neither the flag nor the subject is read from the serialized data, so after
			// deserialization Message returns the stored base message. If the original used the
			// subject template, that is the unformatted text with {0}.
			_specified = false;
		}

		/// <summary>
		/// Information about this <see cref="DuplicateSubjectException"/>.
		/// </summary>
		public override string Message => 
			_specified ? string.Format(DUPLICATE_SUBJECT_ERROR, _duplicateSubject) : base.Message;
	}
}
