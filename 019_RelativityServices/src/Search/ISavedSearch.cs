namespace Relativity.Services.Search
{
    /// <summary>
    /// Marks the saved search kinds (keyword, dtSearch, analytics, data grid); SavedSearchRef's
    /// SearchType names which one.
    /// </summary>
    public interface ISavedSearch
    {
    }
}
