using System;
using System.Linq;
using Relativity.Services.Exceptions;

namespace Relativity.Services.Proxy
{
	/// <summary>
	/// A fault as the server sends it: the full name of the service's exception type and its message.
	/// </summary>
	public class ServiceExceptionWrapper
	{
		public string ErrorType { get; set; }

		public string Message { get; set; }

		/// <summary>
		/// The service's exception again: the named type where it is loaded and takes a message, else a
		/// <see cref="ServiceException"/>.
		/// </summary>
		public static Exception ToException(ServiceExceptionWrapper wrapper)
		{
			Type type = string.IsNullOrEmpty(wrapper?.ErrorType)
				? null
				: AppDomain.CurrentDomain.GetAssemblies()
					.Select(assembly => assembly.GetType(wrapper.ErrorType, false))
					.FirstOrDefault(found => found != null && typeof(Exception).IsAssignableFrom(found) && found.GetConstructor(new[] { typeof(string) }) != null);
			return type == null
				? new ServiceException(wrapper?.Message)
				: (Exception)Activator.CreateInstance(type, wrapper.Message);
		}
	}
}
