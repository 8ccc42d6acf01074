namespace Relativity.Transfer
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    ///     Represents a workspace in the Relativity instance. A Workspace represents a container of cases and documents.
    /// </summary>
    public sealed class Workspace
    {
        /// <summary>
        ///     The artifact identifier used for the admin workspace.
        /// </summary>
        public const int AdminWorkspaceId = -1;

        /// <summary>
        ///     Initializes a new instance of the <see cref="Workspace" /> class.
        /// </summary>
        public Workspace()
        {
            // Lists start empty rather than null so callers can enumerate them on a new instance.
            // Other reference members start null and ArtifactId starts at 0.
            this.ArtifactId = 0;
            this.DefaultFileShare = null;
            this.DefaultFileShareUncPath = null;
            this.DistributedSqlResourceServer = null;
            this.DownloadHandlerUrl = null;
            // Stored as List but exposed only as IReadOnlyList, and the setters are internal, so
            // only this assembly can replace these members.
            this.FileShareResourceServers = new List<FileShareResourceServer>();
            this.Guids = new List<Guid>();
            this.Name = null;
            this.PrimarySqlResourceServer = null;
            this.SqlResourceServers = new List<SqlResourceServer>();
        }

        /// <summary>
        ///     Gets the container for admin level objects that contains objects for all workspaces.that have no specific
        ///     workspace and belong in the Admin workspace.
        /// </summary>
        public static Workspace AdminWorkspace
        {
            // A new instance is built on every access, so two reads are never the same reference.
            // Use IsAdminWorkspace rather than reference equality to recognise it.
            get
            {
                // Unlike the constructor defaults, the UNC path and handler URL are empty strings,
                // not null, and Guids holds a single Guid.Empty entry. The primary and distributed
                // SQL servers stay null.
                return new Workspace
                           {
                               ArtifactId = AdminWorkspaceId,
                               DefaultFileShare = null,
                               DefaultFileShareUncPath = string.Empty,
                               DownloadHandlerUrl = string.Empty,
                               FileShareResourceServers = new List<FileShareResourceServer>(),
                               Guids = new List<Guid> { Guid.Empty },
                               Name = Resources.CoreStrings.WorkspaceAdminName,
                               SqlResourceServers = new List<SqlResourceServer>()
                           };
            }
        }

        /// <summary>
        ///     Gets the artifact id of the <see cref="Workspace" /> object in the Relativity environment.
        /// </summary>
        public int ArtifactId { get; internal set; }

        /// <summary>
        ///     Gets the default file share resource server of the <see cref="Workspace" /> object in the Relativity environment.
        ///     <seealso cref="FileShareResourceServers" />
        /// </summary>
        public RelativityFileShare DefaultFileShare { get; internal set; }

        /// <summary>
        ///     Gets the UNC path to the default file share resource server of the <see cref="Workspace" /> object in the Relativity
        ///     environment.
        /// </summary>
        public string DefaultFileShareUncPath { get; internal set; }

        /// <summary>
        ///     Gets the download handler url.
        /// </summary>
        public string DownloadHandlerUrl { get; internal set; }

        /// <summary>
        ///     Gets the file share resource servers of the <see cref="Workspace" /> object in the Relativity environment.
        ///     <seealso cref="FileShareResourceServer" />
        /// </summary>
        public IReadOnlyList<FileShareResourceServer> FileShareResourceServers { get; internal set; }

        /// <summary>
        ///     Gets the list of GUIDs for this object.
        /// </summary>
        public IReadOnlyList<Guid> Guids { get; internal set; }

        /// <summary>
        ///     Gets the name of the <see cref="Workspace" /> object in the Relativity environment.
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        ///     Gets the primary sql resource server of the <see cref="Workspace" /> object in the Relativity environment.
        ///     <seealso cref="SqlResourceServers" />
        ///     <seealso cref="Relativity.Transfer.SqlResourceServer" />
        /// </summary>
        public SqlResourceServer PrimarySqlResourceServer { get; internal set; }

        /// <summary>
        ///     Gets the distributed (Elixir) primary sql resource server of the <see cref="Workspace" /> object in the Relativity
        ///     environment.
        ///     <seealso cref="SqlResourceServers" />
        ///     <seealso cref="Relativity.Transfer.SqlResourceServer" />
        /// </summary>
        public SqlResourceServer DistributedSqlResourceServer { get; internal set; }

        /// <summary>
        ///     Gets the sql resource servers in the <see cref="Workspace" /> object in the Relativity environment.
        ///     <seealso cref="PrimarySqlResourceServer" />
        ///     <seealso cref="Relativity.Transfer.SqlResourceServer" />
        /// </summary>
        public IReadOnlyList<SqlResourceServer> SqlResourceServers { get; internal set; }

        /// <summary>
        ///     Determines if the current workspace is the admin workspace.
        /// </summary>
        /// <param name="workspace">
        ///     The workspace to check.
        /// </param>
        /// <returns>
        ///     <c>true</c> if expression yields admin <see cref="Workspace" />; otherwise <c>false</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        ///     workspace is null
        /// </exception>
        /// <seealso cref="Workspace.AdminWorkspaceId" />
        public static bool IsAdminWorkspace(Workspace workspace)
        {
            if (workspace == null)
            {
                throw new ArgumentNullException(nameof(workspace));
            }

            // Admin identity depends on ArtifactId alone, and Name and Guids are ignored.
            return IsAdminWorkspace(workspace.ArtifactId);
        }

        /// <summary>
        ///     Determines if the current workspace is the admin workspace given its artifact identifier.
        /// </summary>
        /// <param name="workspaceId">
        ///     The workspace id to check.
        /// </param>
        /// <returns>
        ///     <c>true</c> if expression yields admin <see cref="Workspace" />; otherwise <c>false</c>.
        /// </returns>
        public static bool IsAdminWorkspace(int workspaceId)
        {
            // Only -1 matches. A default-constructed workspace has ArtifactId 0 and is not admin.
            return workspaceId == AdminWorkspaceId;
        }
    }
}
