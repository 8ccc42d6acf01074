namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Specifies the type of install conflict.
    /// </summary>
    public enum ApplicationInstallConflictType
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// There is another application with the same identifier that exists in the target workspace that is locked.
        /// </summary>
        LockedApplication = 1,

        /// <summary>
        /// There is already an existing artifact with the same name in the target workspace.
        /// </summary>
        Name = 2,

        /// <summary>
        /// There is already an existing object type artifact with the same <see cref="Relativity.Services.ObjectType.RelativityObjectType.RelativitySingularObjectName"/> in the target workspace.
        /// </summary>
        FriendlyName = 3,
    }
}
