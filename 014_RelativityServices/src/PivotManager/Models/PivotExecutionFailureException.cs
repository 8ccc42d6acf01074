using System;
using System.Net;
using System.Runtime.Serialization;
using Relativity.Services.Exceptions;

namespace Relativity.Services.PivotManager.Models
{
	/// <summary>
	/// Pivot execution could not be completed background worker job failure.
	/// </summary>
	[Serializable]
	[FaultCode(HttpStatusCode.InternalServerError)]
	public class PivotExecutionFailureException : ServiceException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PivotExecutionFailureException"/> class.
		/// </summary>
		public PivotExecutionFailureException()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PivotExecutionFailureException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		public PivotExecutionFailureException(string message) : base(message)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PivotExecutionFailureException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		/// <param name="innerException">The inner exception.</param>
		public PivotExecutionFailureException(string message, Exception innerException) : base(message, innerException)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PivotExecutionFailureException"/> class.
		/// </summary>
		public PivotExecutionFailureException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
