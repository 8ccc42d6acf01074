/*
 * Public Kepler service contract for client records, covering create, query, read, update, delete
 * and status choice lookup; it extends IDisposable, so proxies can sit in a using block.
 */
namespace Relativity.Services.Client
{
	using System.Collections.Generic;
	using System.Threading.Tasks;

	using Relativity.Kepler.Services;
	using Relativity.Services.Choice;

	[WebService("Client Manager")]
	[ServiceAudience(Relativity.Kepler.Services.Audience.Public)]
	public interface IClientManager : System.IDisposable
	{
		Task<int> CreateSingleAsync(Relativity.Services.Client.Client clientDTO);

		Task<ClientQueryResultSet> QueryAsync(Relativity.Services.Query query);
		Task<ClientQueryResultSet> QueryAsync(Relativity.Services.Query query, int length);
		/// <summary>
		/// Takes a token with start and length rather than a Query, and returns the same result set
		/// type.
		/// </summary>
		Task<ClientQueryResultSet> QuerySubsetAsync(string queryToken, int start, int length);

		Task<Relativity.Services.Client.Client> ReadSingleAsync(int clientArtifactID);

		Task DeleteSingleAsync(int clientArtifactID);

		Task UpdateSingleAsync(Relativity.Services.Client.Client clientDTO);

		Task<List<ChoiceRef>> GetStatusChoicesForClientAsync();
	}
}
