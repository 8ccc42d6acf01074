namespace Relativity.Services.Security
{
	using System;
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Security.Models;

	/// <summary>
	/// Represents the layer with operations for managing OAuth2 clients.
	/// </summary>
	[WebService("OAuth2 Client Manager")]
	[ServiceAudience(Audience.Private)]
	public interface IOAuth2ClientManager : IDisposable
	{
		/// <summary>
		/// Reads all existing OAuth2 clients.
		/// </summary>
		Task<List<OAuth2Client>> ReadAllAsync();

		/// <summary>
		/// Reads an OAuth2 client by id.
		/// </summary>
		/// <param name="id">Client id.</param>
		/// <returns>Given client.</returns>
		Task<OAuth2Client> ReadAsync(string id);

		/// <summary>
		/// Creates a new OAuth2 client.
		/// </summary>
		/// <param name="name">Client name.</param>
		/// <param name="flow">OAuth2 flow.</param>
		/// <param name="redirectUris">Client redirect URI.</param>
		/// <param name="contextUser">Artifact id of a user that client will be impersonating.</param>
		/// <returns>Newly created client.</returns>
		Task<OAuth2Client> CreateAsync(string name, OAuth2Flow flow, IEnumerable<Uri> redirectUris, int? contextUser);

		/// <summary>
		/// Creates a new OAuth2 client.
		/// </summary>
		/// <param name="newClient">The client which is to be created.</param>
		/// <returns>Newly created client.</returns>
		Task<OAuth2Client> CreateAsync(OAuth2Client newClient);

		/// <summary>
		/// Modifies a given OAuth2 client.
		/// </summary>
		/// <param name="client">Client with modified properties.</param>
		/// <remarks>Only client name, redirect URIs and supress consent can be modified.</remarks>
		Task SaveAsync(OAuth2Client client);

		/// <summary>
		/// Deletes a given OAuth2 client.
		/// </summary>
		/// <param name="id">Client id.</param>
		Task DeleteAsync(string id);

		/// <summary>
		/// Regenerates client secret.
		/// </summary>
		/// <param name="id">Client id.</param>
		/// <returns>New client secret.</returns>
		Task<string> RegenerateSecretAsync(string id);
	}
}
