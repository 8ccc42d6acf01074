/*
 * Service exception tagged with the BadRequest (400) fault code; its four constructors, including
 * the protected serialization one, only forward their arguments to ServiceException.
 */
using System;
using System.Net;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	[FaultCode(HttpStatusCode.BadRequest)]
	public class SearchProviderPermissionException : ServiceException
	{
		public SearchProviderPermissionException()
			: base()
		{
		}

		public SearchProviderPermissionException(string message)
			: base(message)
		{
		}

		public SearchProviderPermissionException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		protected SearchProviderPermissionException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}
	}
}
