namespace Relativity.Services.Search
{
    using System.Collections.Generic;

    using Relativity.Services.RelativityApplication;

    /// <summary>
    /// An object that can belong to Relativity applications.
    /// </summary>
    public interface IRelativityApplicationAssociable
    {
        List<RelativityApplicationRef> RelativityApplications { get; set; }
    }
}
