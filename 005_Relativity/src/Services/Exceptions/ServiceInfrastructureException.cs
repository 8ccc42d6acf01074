/*
 * Serializable exception with the four standard constructors, each passing straight to Exception.
 * Unlike the other exception types here, it carries no FaultCode attribute.
 */
using System;
using System.Runtime.Serialization;

namespace Relativity.Services.Exceptions
{
	[Serializable]
	public class ServiceInfrastructureException : Exception
	{
		public ServiceInfrastructureException() : base()
		{
		}
		public ServiceInfrastructureException(string message) : base(message)
		{
		}

		public ServiceInfrastructureException(string message, Exception inner) : base(message, inner)
		{
		}
		protected ServiceInfrastructureException(
		  SerializationInfo info,
		  StreamingContext context)
		  : base(info, context)
		{
		}
	}
}
