namespace Relativity.Services.Interfaces.Client
{
    using System;
    using System.Collections.Generic;
    using System.Threading;
    using System.Threading.Tasks;

    using Relativity.Kepler.Services;
    using Relativity.Services.DataContracts.DTOs;
    using Relativity.Services.Interfaces.Client.Models;
    using Relativity.Services.Interfaces.Shared.Models;
    using Relativity.Services.Objects.DataContracts;

    /// <summary>
    /// Deals with all CRUD operations for Client's
    /// </summary>
    [WebService("Client Manager")]
    [ServiceAudience(Audience.Public)]
    [RoutePrefix("workspace")]
    public interface IClientManager : IDisposable
    {
        /// <summary>
        /// Creates a client
        /// </summary>
        /// <param name="clientRequest">Defines the request to create a client</param>
        /// <returns>Returns <see cref="ClientResponse"/> representing the new object created</returns>
        [HttpPost]
        [Route("-1/clients")]
        Task<ClientResponse> CreateAsync(ClientRequest clientRequest);

        /// <summary>
        /// Reads a client
        /// </summary>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <returns>Returns an serialized version of the <see cref="ClientResponse"/> object</returns>
        [HttpGet]
        [Route("-1/clients/{clientID:int}")]
        Task<ClientResponse> ReadAsync(int clientID);

        /// <summary>
        /// Reads a client
        /// </summary>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="includeMetadata">Defines wether or not Metadata is included in the request</param>
        /// <param name="includeActions">Defines wether or not Actions are included in the request</param>
        /// <returns>Returns an serialized version of the <see cref="ClientResponse"/> object</returns>
        [HttpGet]
        [Route("-1/clients/{clientID:int}/{includeMetadata:bool}/{includeActions:bool}")]
        Task<ClientResponse> ReadAsync(int clientID, bool includeMetadata, bool includeActions);

        /// <summary>
        /// Updates a clients information on save
        /// </summary>
        /// <param name="clientID"> specifies the Client ArtifactID</param>
        /// <param name="clientRequest">Defines the request to update a client</param>
        /// <returns>A <see cref="ClientResponse"/> object representing the RDO of the client.</returns>
        [HttpPut]
        [Route("-1/clients/{clientID:int}")]
        Task<ClientResponse> UpdateAsync(int clientID, ClientRequest clientRequest);

        /// <summary>
        /// Updates the client asynchronously.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <param name="clientRequest">The client request.</param>
        /// <param name="lastModifiedOn">The last modified on.</param>
        /// <returns>A <see cref="ClientResponse"/> object representing the updated client.</returns>
        [HttpPut]
        [Route("-1/clients/{clientID:int}")]
        Task<ClientResponse> UpdateAsync(int clientID, ClientRequest clientRequest, DateTime lastModifiedOn);

        /// <summary>
        /// Deletes a <see cref="ClientResponse"/> object in Relativity
        /// </summary>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpDelete]
        [Route("-1/clients/{clientID:int}")]
        Task DeleteAsync(int clientID);

        /// <summary>
        /// Queries all the groups for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/groups")]
        Task<QueryResultSlim> QueryGroupsAsync(QueryRequest request, int start, int length, int clientID);

        /// <summary>
        /// Queries all the groups for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="progress">Our current update on the progress of the information being returned.</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/groups")]
        Task<QueryResultSlim> QueryGroupsAsync(QueryRequest request, int start, int length, int clientID, IProgress<ProgressReport> progress);

        /// <summary>
        /// Queries all the groups for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="cancel">Token sent to the manager to cancel the query</param>
        /// <param name="progress">Our current update on the progress of the information being returned.</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/groups")]
        Task<QueryResultSlim> QueryGroupsAsync(QueryRequest request, int start, int length, int clientID, CancellationToken cancel, IProgress<ProgressReport> progress);

        /// <summary>
        /// Queries all the matters for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/matters")]
        Task<QueryResultSlim> QueryMattersAsync(QueryRequest request, int start, int length, int clientID);

        /// <summary>
        /// Queries all the matters for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="progress">Our current update on the progress of the information being returned.</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/matters")]
        Task<QueryResultSlim> QueryMattersAsync(QueryRequest request, int start, int length, int clientID, IProgress<ProgressReport> progress);

        /// <summary>
        /// Queries all the matters for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="cancel">Token sent to the manager to cancel the query</param>
        /// <param name="progress">Our current update on the progress of the information being returned.</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/matters")]
        Task<QueryResultSlim> QueryMattersAsync(QueryRequest request, int start, int length, int clientID, CancellationToken cancel, IProgress<ProgressReport> progress);

        /// <summary>
        /// Queries all the users for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/users")]
        Task<QueryResultSlim> QueryUsersAsync(QueryRequest request, int start, int length, int clientID);

        /// <summary>
        /// Queries all the users for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="progress">Our current update on the progress of the information being returned.</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/users")]
        Task<QueryResultSlim> QueryUsersAsync(QueryRequest request, int start, int length, int clientID, IProgress<ProgressReport> progress);

        /// <summary>
        /// Queries all the users for this keplerserivce instance
        /// </summary>
        /// <param name="request">Contains all the request objects supplied by the request. Used in combination with the start/lenth parameters</param>
        /// <param name="start">Postion of the document list you would like to start</param>
        /// <param name="length">Number of rows to get from the postition of the document list</param>
        /// <param name="clientID">Current client we're reading for tab look up's</param>
        /// <param name="cancel">Token sent to the manager to cancel the query</param>
        /// <param name="progress">Our current update on the progress of the information being returned.</param>
        /// <returns>A <see cref="QueryResultSlim"/> data set based upon the specified <paramref name="start"/> and <paramref name="length"/></returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/users")]
        Task<QueryResultSlim> QueryUsersAsync(QueryRequest request, int start, int length, int clientID, CancellationToken cancel, IProgress<ProgressReport> progress);

        /// <summary>
        /// Gets a list of statuses that can be assigned to a client.
        /// </summary>
        /// <returns>Returns a list of <see cref="DisplayableObjectIdentifier"/>.</returns>
        [HttpGet]
        [Route("-1/clients/eligible-statuses")]
        Task<List<DisplayableObjectIdentifier>> GetEligibleStatusesAsync();

        /// <summary>
        /// Creates a client domain request key for specified client.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <returns>A <see cref="Task{String}">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/create-request-key")]
        Task<string> CreateClientDomainRequestKeyAsync(int clientID);

        /// <summary>
        /// Submits client domain activation key.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <param name="activationKey">The activation key.</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/submit-activation-key")]
        Task SubmitClientDomainActivationKeyAsync(int clientID, string activationKey);

        /// <summary>
        /// Submits client domain activation key.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <param name="activationKey">The activation key.</param>
        /// <param name="progress">A <see cref="IProgress{ProgressReport}">progress</see> of the operation.</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/submit-activation-key")]
        Task SubmitClientDomainActivationKeyAsync(int clientID, string activationKey, IProgress<ProgressReport> progress);

        /// <summary>
        /// Submits client domain activation key.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <param name="activationKey">The activation key.</param>
        /// <param name="cancel">A <see cref="CancellationToken">cancellation token</see>.</param>
        /// <param name="progress">A <see cref="IProgress{ProgressReport}">progress</see> of the operation.</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/submit-activation-key")]
        Task SubmitClientDomainActivationKeyAsync(int clientID, string activationKey, CancellationToken cancel, IProgress<ProgressReport> progress);

        /// <summary>
        /// Activates client domain agent.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/activate")]
        Task ActivateClientDomainAsync(int clientID);

        /// <summary>
        /// Activates client domain agent.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <param name="progress">A <see cref="IProgress{ProgressReport}">progress</see> of the operation.</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/activate")]
        Task ActivateClientDomainAsync(int clientID, IProgress<ProgressReport> progress);

        /// <summary>
        /// Activates client domain agent.
        /// </summary>
        /// <param name="clientID">The client identifier.</param>
        /// <param name="cancel">A <see cref="CancellationToken">cancellation token</see>.</param>
        /// <param name="progress">A <see cref="IProgress{ProgressReport}">progress</see> of the operation.</param>
        /// <returns>A <see cref="Task">task</see> representing the asynchronous operation.</returns>
        [HttpPost]
        [Route("-1/clients/{clientID:int}/client-domain/activate")]
        Task ActivateClientDomainAsync(int clientID, CancellationToken cancel, IProgress<ProgressReport> progress);
    }
}
