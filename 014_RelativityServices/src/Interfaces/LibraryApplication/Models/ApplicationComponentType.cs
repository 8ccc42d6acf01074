namespace Relativity.Services.Interfaces.LibraryApplication.Models
{

    /// <summary>
    /// Identifies the component type. Used to identify an artifact within the <see cref="RelativityApplicationPackage"/>.
    /// </summary>
    public enum ApplicationComponentType
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Single choice.
        /// </summary>
        Choice = 1,

        /// <summary>
        /// Field.
        /// </summary>
        Field = 2,

        /// <summary>
        /// Layout.
        /// </summary>
        Layout = 3,

        /// <summary>
        /// ObjectType artifact.
        /// </summary>
        ObjectType = 4,

        /// <summary>
        /// Object rule.
        /// </summary>
        ObjectRule = 5,

        /// <summary>
        /// Event handler.
        /// </summary>
        EventHandler = 6,

        /// <summary>
        /// Tab.
        /// </summary>
        Tab = 7,

        /// <summary>
        /// View.
        /// </summary>
        View = 8,

        /// <summary>
        /// Script.
        /// </summary>
        Script = 9,

        /// <summary>
        /// Instance artifact.
        /// </summary>
        Instance = 10,

        /// <summary>
        /// Custom Page.
        /// </summary>
        CustomPage = 11,

        /// <summary>
        /// Agent Type.
        /// </summary>
        AgentType = 12,

        /// <summary>
        /// Install Event Handler.
        /// </summary>
        InstallEventHandler = 13,

        /// <summary>
        /// Resource File.
        /// </summary>
        ResourceFile = 14,

        /// <summary>
        /// Mass operation.
        /// </summary>
        MassOperation = 15,

        /// <summary>
        /// Master Agent Type.
        /// </summary>
        MasterAgentType = 16,

        /// <summary>
        /// Saved Search.
        /// </summary>
        SavedSearch = 17,

        /// <summary>
        /// Searchable Object Type.
        /// </summary>
        SearchProvider = 18,

        /// <summary>
        /// Dashboard.
        /// </summary>
        Dashboard = 19,
    }
}
