namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    using System.Collections.Generic;

    using Relativity.Services.Interfaces.Shared.Models;

    /// <summary>
    /// Install response contract: identifies the library application once and carries one result
    /// per workspace in the collection of results.
    /// </summary>
    public interface IInstallApplicationResponse
    {
        /// <summary>
        /// Gets or sets the library object identifier.
        /// </summary>
        ObjectIdentifier ApplicationIdentifier { get; set; }
        
		/// <summary>
		/// Gets or sets the results for a collection of workspaces.
		/// </summary>
		List<InstallApplicationResult> Results { get; set; }
    }
}
