namespace Relativity.Services.Interfaces.Document
{
    using System;
    using System.Collections.Generic;
    using System.Threading.Tasks;

    using Relativity.Kepler.Services;
    using Relativity.Kepler.Transport;
    using Relativity.Services.Interfaces.Document.Models;

    /// <summary>
    /// Deals with all CRUD operations for Document/File Handling Operations.
    /// </summary>
    [WebService("Document File Manager")]
    [ServiceAudience(Audience.Public)]
    [RoutePrefix("workspace/{workspaceID:int}")]
    public interface IDocumentFileManager : IDisposable
    {
        /// <summary>
        /// Downloads the native file of a Document ArtifactID.
        /// </summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing</param>
        /// <param name="documentID">DocumentID, object identifier</param>
        /// <returns>An <see cref="IKeplerStream"/> that represents the noted document.</returns>
        [HttpGet]
        [Route("downloadnativefile/{documentID:int}/")]
        Task<IKeplerStream> DownloadNativeFileAsync(int workspaceID, int documentID);

        /// <summary>
        /// Returns the contents of a file contained in the file repository.
        /// </summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing</param>
        /// <param name="fileGuid">Id of the File that we are accesing</param>
        /// <returns>An <see cref="IKeplerStream"/> that represents the noted file.</returns>
        [HttpGet]
        [Route("downloadfile/{fileGuid:guid}")]
        Task<IKeplerStream> DownloadFileAsync(int workspaceID, Guid fileGuid);

        /// <summary>
        /// Should allow us to get a list of available file's either Original or Produced for
        /// Document ArtifactID.
        /// </summary>
        /// <param name="workspaceID">Id of the Workspace that we are accesing</param>
        /// <param name="documentID">DocumentID, object identifier</param>
        /// <returns>A <see cref="List{T}"/> of <see cref="DocumentFile"/></returns>
        [HttpGet]
        [Route("fileinfo/{documentID:int}")]
        Task<List<DocumentFile>> GetFileInfoAsync(int workspaceID, int documentID);
    }
}
