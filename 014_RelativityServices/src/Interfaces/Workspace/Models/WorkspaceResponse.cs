using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Workspace.Models
{
	/// <summary>
	/// This class contains the response information for CRUD operations on workspaces.
	/// </summary>
	[DataContract]
	public class WorkspaceResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Defines a client object for a workspace.
		/// </summary>
		[DataMember]
		public Securable<DisplayableObjectIdentifier> Client { get; set; }

		/// <summary>
		/// Defines the client number of the workspace.
		/// </summary>
		[DataMember]
		public Securable<string> ClientNumber { get; set; }

		/// <summary>
		/// <para>The key for defining the url used to generate HTML from a native file on the Export page in the Relativity.Web application.</para>
		/// <para>Not required for V1 workspaces.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public string DownloadHandlerUrl { get; set; }

		/// <summary>
		/// <para>Determines whether document list data grid objects,fields, and field values are copied to a workspace data grid database in addition to the workspace database.</para>
		/// <para> Not required for V1 or V2 workspaces.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public bool EnableDataGrid { get; set; }

		/// <summary>
		/// Defines a matter object for a workspace.
		/// </summary>
		[DataMember(IsRequired = true)]
		public Securable<DisplayableObjectIdentifier> Matter { get; set; }

		/// <summary>
		/// Defines the matter number of the workspace.
		/// </summary>
		[DataMember]
		public Securable<string> MatterNumber { get; set; }

		/// <summary>
		/// Defines the default production restrictions for the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> ProductionRestrictions { get; set; }

		/// <summary>
		/// Defines a resource pool object for a workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> ResourcePool { get; set; }

		/// <summary>
		/// Gets or sets the fie repository where administrators deposit documents for the import process and where the Export process places copies of all exported files.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> DefaultFileRepository { get; set; }

		/// <summary>
		/// Gets or sets a different location for storing copies of natively imported files. If not specified, the server assigned to store the Document List Data Grid(<see cref="EnableDataGrid"/>) will be used.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> DataGridFileRepository { get; set; }

		/// <summary>
		/// Gets or sets the ResourceServer in which to store servers that replicate data.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> DefaultCacheLocation { get; set; }

		/// <summary>
		/// Gets or sets the Resource SQL server that hosts the docBase database. This value is used to create the workspace. The server can be determined by querying the EDDSDBO.ResourceServer table.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> SqlServer { get; set; }

		/// <summary>
		/// Gets or sets the credentials for connecting to AzureStorage for use by the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> AzureCredentials { get; set; }

		/// <summary>
		/// Gets or sets the credentials to use to provision the workspace on the remote file system, an subsequently, determines which remote file system in which to use.
		/// Setting this value is both a security- and tenant-consideration.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> AzureFileSystemCredentials { get; set; }

		/// <summary>
		/// <para>The NameIDPair containing the code of the language to be used for Full Text searching.</para>
		/// <para>Required for Aplication.Workspace Kepler API. Not required for other Keler and Relativity APIs that call CreateWorkspace or UpdateWorkspace methods.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public NameIDPair SqlFullTextLanguage { get; set; }

		/// <summary>
		/// <para>Required if the caller uses the updateWorkspace method.</para>
		/// <para>Gets or sets the status of the workspace ObjectIdentifier to identify as a destination for collecting data for this workspace.</para>
		/// <para>NOTE: This key is available when using the REST Architecture and updating workspaces via HTTP PUT. Use the ResumeWorkspace or SuspendWorkspace methods to generate <see cref="NotSupportedException"/>s on updateWorkspaceRequests that include the status.</para>
		/// <para>The following values the are available choices for this field and the conditions that appear as a result of selecting each status:</para>
		/// <para>Archiving: the workspace will be archived the next time the ArchiveQueueManager runs.</para>
		/// <para>Archive Failed: a condition that appears if the workspace undergoes archiving but the attempt fails.</para>
		/// <para>Archive Fixed: the condition that appears for a workspace with an archive failed status once the archiving process has been remedied.</para>
		/// <para>Archived: the terminal condition  that appears once the workspace has been successfully archived by the ArchiveQueueManager agent.</para>
		/// <para>Open: the workspace is fully operational and available for review.</para>
		/// <para>Suspended: the workspace is temporarily taken offline via the suspendWorkspace call from the WorkspaceController out of reach of review users in Relativity. HTML5 Viewer are still functional. | This condition can be changed via the resumeWorkspace call from the WorkspaceController.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public DisplayableObjectIdentifier Status { get; set; }

		/// <summary>
		/// <para>The key for defining the workspace admin group associated with the persons tied to the container for UI display and client domain assignment for user authentication with the workspace.</para>
		/// <para>Not required in the Workspace v2 namespace when calling CreateAsync.</para>
		/// <para>Required for Application.Workspace when calling the CreateWorkspace Kepler endpoint. Not required for other Kepler or Relativity API calls to the CreateWorkspace endpoint.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<DisplayableObjectIdentifier> WorkspaceAdminGroup { get; set; }

		/// <summary>
		/// The keywords identifying the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public string Keywords { get; set; }

		/// <summary>
		/// The notes  for the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public string Notes { get; set; }

		/// <summary>
		/// Represents the date and time when the artifact first came into existence on the server. This is adjusted for local timezone.
		/// </summary>
		/// <value>
		/// Date and time when the artifact first came into existence on the server, adjusted for local timezone.
		/// </value>
		[DataMember]
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Represents object that the artifact was created by.
		/// </summary>
		/// <value>
		/// Object that the artifact was created by.
		/// </value>
		[DataMember]
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Represents the object that last modified the artifact.
		/// </summary>
		/// <value>
		/// Object that last modified the artifact.
		/// </value>
		[DataMember]
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Represents the date the artifact was last modified. This is adjusted for local timezone.
		/// </summary>
		/// <value>
		/// Date the artifact was last modified, adjusted for the local timezone.
		/// </value>
		[DataMember]
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Represents an object that contains metadata about a workspace response object.
		/// </summary>
		/// <value>
		/// The metadata about workspace response object.
		/// </value>
		[DataMember]
		public Meta Meta { get; set; }

		/// <summary>
		/// Represents a collection that contains the actions allowed to perform on a workspace response object.
		/// </summary>
		/// <value>
		/// The actions allowed to be performed on a workspace response object.
		/// </value>
		[DataMember]
		public List<Shared.Models.Action> Actions { get; set; }
	}
}
