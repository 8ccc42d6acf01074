namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    using System;

    /// <summary>
    /// Specifies the resolution to apply to an install conflict.
    /// </summary>
    public enum ApplicationInstallConflictResolutionType
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Renames the application artifact. There must exist exactly one resolution of this type for each detected <see cref="ApplicationInstallConflict"/> with <see cref="ApplicationInstallConflictType.Name"/>. You can rename fields and object types. This is potentially confusing.
        /// </summary>
        [Obsolete("You can rename fields and object types. This is potentially confusing.")]
        RenameField = 1,

        /// <summary>
        /// Renames the application artifact. There must exist exactly one resolution of this type for each detected <see cref="ApplicationInstallConflict"/> with <see cref="ApplicationInstallConflictType.Name"/>.
        /// </summary>
        Rename = RenameField,

        /// <summary>
        /// Renames the <see cref="Relativity.Services.ObjectType.RelativityObjectType.RelativitySingularObjectName"/> for an application <see cref="Relativity.Services.Objects.DataContracts.RelativityObjectType"/> in order to resolve a conflict of type <see cref="ApplicationInstallConflictType.FriendlyName"/>.
        /// </summary>
        RenameRelationalFriendlyName = 2,

        /// <summary>
        /// Map the application artifact to an existing artifact of the same artifact type codetype with the same name and the same application GUID.
        /// </summary>
        MapField = 3,

        /// <summary>
        /// Unlock associated applications for which this conflict applies.
        /// </summary>
        UnlockAssociatedApplications = 4,
    }
}
