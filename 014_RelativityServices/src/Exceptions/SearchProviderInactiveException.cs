using System;
using System.Net;
using System.Runtime.Serialization;
using Relativity.Services;

namespace Relativity.Services.Exceptions
{
	/// <summary>
	/// Exception to express that the selected search provider is currently inactive.
	/// Maps to http status code 400 - Bad Request
	/// </summary>
	[Serializable]
	[FaultCode(HttpStatusCode.BadRequest)]
	public class SearchProviderInactiveException : ServiceException
	{
		public SearchProviderInactiveException()
			: base()
		{
		}

		public SearchProviderInactiveException(string message)
			: base(message)
		{
		}

		public SearchProviderInactiveException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		protected SearchProviderInactiveException(SerializationInfo info, StreamingContext context)
		: base(info, context)
		{
		}
	}
}
