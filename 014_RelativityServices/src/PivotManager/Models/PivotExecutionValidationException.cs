using System;
using System.Net;
using Relativity.Services.Exceptions;

namespace Relativity.Services.PivotManager.Models
{
	/// <summary>
	/// Pivot request validation failed exception.
	/// </summary>
	[Serializable]
	[FaultCode(HttpStatusCode.BadRequest)]
	public class PivotExecutionValidationException : ServiceException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PivotExecutionValidationException"/> class.
		/// </summary>
		/// <param name="reasonForInvalidation">The reason for invalidation.</param>
		public PivotExecutionValidationException(string reasonForInvalidation) : base(reasonForInvalidation)
		{
		}
	}
}
