/*
 * EnumerationException for a missing path; the parameterless constructor sets error code 3 and a
 * resource message.
 */
using Relativity.Transfer.Resources;
using System;

namespace Relativity.Transfer.Enumeration
{
	[Serializable]
	public class PathDoesNotExistException : EnumerationException
	{
		public PathDoesNotExistException()
			: base(3, CoreStrings.PathDoesNotExistEnumerationExceptionMessage)
		{
		}

		public PathDoesNotExistException(string message, Exception innerException) : base(message, innerException)
		{
			
		}
	}
}
