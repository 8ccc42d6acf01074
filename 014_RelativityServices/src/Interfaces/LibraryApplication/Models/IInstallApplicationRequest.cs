namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    using System.Collections.Generic;

    /// <summary>
    /// Install request contract; one request names every target workspace through its list of
    /// workspace IDs.
    /// </summary>
    public interface IInstallApplicationRequest
    {
        /// <summary>
        /// Gets or sets a list of workspaces to install the library application to.
        /// </summary>
        List<int> WorkspaceIDs { get; set; }
    }
}
