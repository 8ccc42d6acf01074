namespace Relativity.Services.Security
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Security.Models;

	/// <summary>
	/// The Federated Instance Manager contract.
	/// </summary>
	[WebService("Federated Instance Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IFederatedInstanceManager : IDisposable
	{
		/// <summary>
		/// Retrieves all available federated instances.
		/// </summary>
		/// <returns>The collection of all available instances.</returns>
		Task<IReadOnlyCollection<FederatedInstance>> ReadAllAsync();

		/// <summary>
		/// Retrieves the specified federated instance.
		/// </summary>
		/// <param name="name">The name of the instance to retrieve.</param>
		/// <returns>The requested instance.</returns>
		Task<FederatedInstance> ReadAsync(string name);

		/// <summary>
		/// Creates a new federated instance.
		/// </summary>
		/// <param name="instance">The details of the instance to create.</param>
		/// <remarks>
		/// Only the federated instance name and URL are respected when creating an instance.
		/// </remarks>
		Task CreateAsync(FederatedInstance instance);

		/// <summary>
		/// Updates the specified federated instance.
		/// </summary>
		/// <param name="instance">The new federated instance.</param>
		/// <remarks>Neither name nor artifact ID can be updated via this method.</remarks>
		Task UpdateAsync(FederatedInstance instance);

		/// <summary>
		/// Deletes the specified federated instance.
		/// </summary>
		/// <param name="name">The name of the instance to delete.</param>
		Task DeleteAsync(string name);
	}
}
