using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;

using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Defines a service locator for services that need to be setup only once a process.
	/// </summary>
	public static class ServiceObjectLocator
	{
		/// <summary>
		/// One process-wide dictionary shared by all callers; nothing here locks it, so callers
		/// must not register and read concurrently.
		/// </summary>
		private static readonly IDictionary<Type, object> Services = CreateDefaultServices();

		#region API Methods

		/// <summary>
		/// Clears the services from locator.
		/// </summary>
		public static void Clear()
		{
			// After this, every GetService call fails until Register or Reload puts services back.
			Services.Clear();
		}

		/// <summary>
		/// Gets a service from the locator.
		/// </summary>
		/// <typeparam name="T">The service type.</typeparam>
		/// <returns>The service object</returns>
		public static T GetService<T>() where T : class
		{
			try
			{
				// An unregistered type makes the indexer throw, which is rethrown as a
				// TransferException; a registered value of an unrelated type returns null instead.
				return Services[typeof(T)] as T;
			}
			catch (Exception ex)
			{
				throw new TransferException(
					string.Format(
						CultureInfo.CurrentCulture,
						CoreStrings.ServiceNotRegisteredExceptionMessage,
						typeof(T)),
					ex,
					true);
			}
		}

		/// <summary>
		/// Adds a service to the locator.
		/// </summary>
		/// <typeparam name="T">The service type.</typeparam>
		/// <param name="service">The service object.</param>
		public static void Register<T>(T service)
		{
			// Registering the same type again replaces the earlier service. The key is the static
			// type T, not the runtime type of the object.
			Services[typeof(T)] = service;
		}

		/// <summary>
		/// Clears and reloads the services required by SDK.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "No user input")]
		public static void Reload()
		{
			// Services registered by callers are dropped as well, and only the defaults come back.
			Clear();
			var defaultServices = CreateDefaultServices();
			foreach (var type in defaultServices.Keys)
			{
				Services[type] = defaultServices[type];
			}
		}

		#endregion API Methods

		#region Private Methods

		/// <summary>
		/// Loads the default services.
		/// </summary>
		/// <returns>The default services keyed by service type.</returns>
		private static IDictionary<Type, object> CreateDefaultServices()
		{
			// Only the file system service is registered by default.
			return new Dictionary<Type, object>()
			{
				{ typeof(IFileSystemService), new FileSystemService() }
			};
		}

		#endregion Private Methods
	}
}
