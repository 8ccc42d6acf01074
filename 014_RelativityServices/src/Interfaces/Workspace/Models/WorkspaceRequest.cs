using System;
using System.Runtime.Serialization;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Workspace.Models
{
	/// <summary>
	/// This class contains the arguments required to create or update a workspace.
	/// Some servers have addtional keys that are conditionally required.
	/// </summary>
	[DataContract]
	public class WorkspaceRequest
	{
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
		public Securable<ObjectIdentifier> Matter { get; set; }

		/// <summary>
		/// Defines the name of the workspace.
		/// </summary>
		[DataMember(IsRequired = true)]
		public string Name { get; set; }

		/// <summary>
		/// The default production restrictions for the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> ProductionRestrictions { get; set; }

		/// <summary>
		/// Gets or sets the <see cref="kCura.EDDS.Types.ResourcePool"/> for the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> ResourcePool { get; set; }

		/// <summary>
		/// Gets or sets the fie repository where administrators deposit documents for the import process and where the Export process places copies of all exported files.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> DefaultFileRepository { get; set; }

		/// <summary>
		/// Gets or sets a different location for storing copies of natively imported files. If not specified, the server assigned to store the Document List Data Grid(<see cref="EnableDataGrid"/>) will be used.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> DataGridFileRepository { get; set; }

		/// <summary>
		/// Gets or sets the ResourceServer in which to store servers that replicate data.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> DefaultCacheLocation { get; set; }

		/// <summary>
		/// Gets or sets the Resource SQL server that hosts the docBase database. This value is used to create the workspace. The server can be determined by querying the EDDSDBO.ResourceServer table.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> SqlServer { get; set; }

		/// <summary>
		/// Gets or sets the credentials for connecting to AzureStorage for use by the workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> AzureCredentials { get; set; }

		/// <summary>
		/// Gets or sets the credentials to use to provision the workspace on the remote file system, an subsequently, determines which remote file system in which to use.
		/// Setting this value is both a security- and tenant-consideration.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> AzureFileSystemCredentials { get; set; }

		/// <summary>
		/// <para>The code of the language to be used for Full Text searching.</para>
		/// <para>Required for Aplication.Workspace Kepler API. Not required for other Keler and Relativity APIs that call CreateWorkspace or UpdateWorkspace methods.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public int SqlFullTextLanguage { get; set; }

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
		public ObjectIdentifier Status { get; set; }

		/// <summary>
		/// Defines the template workspace to use when creating a new workspace.
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> Template { get; set; }

		/// <summary>
		/// <para>The key for defining the workspace admin group associated with the persons tied to the container for UI display and client domain assignment for user authentication with the workspace.</para>
		/// <para>Not required in the Workspace v2 namespace when calling CreateAsync.</para>
		/// <para>Required for Application.Workspace when calling the CreateWorkspace Kepler endpoint. Not required for other Kepler or Relativity API calls to the CreateWorkspace endpoint.</para>
		/// </summary>
		[DataMember(IsRequired = false)]
		public Securable<ObjectIdentifier> WorkspaceAdminGroup { get; set; }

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
		/// Initializes a new instance of the <see cref="WorkspaceRequest"/> class.
		/// </summary>
		public WorkspaceRequest()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="WorkspaceRequest"/> class based off a workspace response.
		/// </summary>
		/// <param name="workspaceResponse">The workspace to construct the request with.</param>
		public WorkspaceRequest(WorkspaceResponse workspaceResponse)
		{
			// Rejects a null response up front. Without this check the first property read would
			// throw a less descriptive exception.
			if (workspaceResponse == null)
			{
				throw new ArgumentNullException(nameof(workspaceResponse));
			}

			this.Keywords = workspaceResponse.Keywords;
			this.Notes = workspaceResponse.Notes;
			this.Name = workspaceResponse.Name;
			// Only the numeric ID of the language pair is kept. SqlFullTextLanguage must be
			// non-null on the response, or this line throws.
			this.SqlFullTextLanguage = workspaceResponse.SqlFullTextLanguage.ID;
			// Reference assignment: the request and the response share the same Status instance.
			this.Status = workspaceResponse.Status;
			this.DownloadHandlerUrl = workspaceResponse.DownloadHandlerUrl;

			// A null Securable on the response leaves the request property null. A secured one
			// becomes a value-less Securable marked Secured, so a hidden identifier is never
			// copied back into an update. The same pattern repeats for every Securable below.
			// EnableDataGrid, ProductionRestrictions and Template are not copied and keep their
			// defaults.
			if (workspaceResponse.Matter != null)
			{
				this.Matter = workspaceResponse.Matter.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.Matter.Value));
			}

			if (workspaceResponse.WorkspaceAdminGroup != null)
			{
				this.WorkspaceAdminGroup = workspaceResponse.WorkspaceAdminGroup.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.WorkspaceAdminGroup.Value));
			}

			if (workspaceResponse.AzureCredentials != null)
			{
				this.AzureCredentials = workspaceResponse.AzureCredentials.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.AzureCredentials.Value));
			}

			if (workspaceResponse.AzureFileSystemCredentials != null)
			{
				this.AzureFileSystemCredentials = workspaceResponse.AzureFileSystemCredentials.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.AzureFileSystemCredentials.Value));
			}

			if (workspaceResponse.SqlServer != null)
			{
				this.SqlServer = workspaceResponse.SqlServer.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.SqlServer.Value));
			}

			if (workspaceResponse.DataGridFileRepository != null)
			{
				this.DataGridFileRepository = workspaceResponse.DataGridFileRepository.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.DataGridFileRepository.Value));
			}

			if (workspaceResponse.DefaultCacheLocation != null)
			{
				this.DefaultCacheLocation = workspaceResponse.DefaultCacheLocation.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.DefaultCacheLocation.Value));
			}

			if (workspaceResponse.DefaultFileRepository != null)
			{
				this.DefaultFileRepository = workspaceResponse.DefaultFileRepository.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.DefaultFileRepository.Value));
			}

			if (workspaceResponse.ResourcePool != null)
			{
				this.ResourcePool = workspaceResponse.ResourcePool.Secured
					? new Securable<ObjectIdentifier>() { Secured = true }
					: new Securable<ObjectIdentifier>(new ObjectIdentifier(workspaceResponse.ResourcePool.Value));
			}
		}

		/// <summary>
		/// This casts the workspace response object to workspace request.
		/// </summary>
		/// <param name="response">The workspace response used to cast.</param>
		public static implicit operator WorkspaceRequest(WorkspaceResponse response)
		{
			// Allows a WorkspaceResponse to be passed wherever a WorkspaceRequest is expected. A
			// null response throws ArgumentNullException here.
			return new WorkspaceRequest(response);
		}
	}
}
