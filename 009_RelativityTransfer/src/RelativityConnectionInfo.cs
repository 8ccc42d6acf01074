namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Where and as whom the transfer clients reach the server: its host, the legacy web API URL,
	/// the credentials and the workspace.
	/// </summary>
	public sealed class RelativityConnectionInfo
	{
		public RelativityConnectionInfo()
		{
			this.WorkspaceId = Workspace.AdminWorkspaceId;
		}

		public RelativityConnectionInfo(Uri host, IHttpCredential credential, int workspaceId)
			: this(host, credential, workspaceId, null)
		{
		}

		public RelativityConnectionInfo(Uri host, IHttpCredential credential, int workspaceId, Uri webApiServiceUrl)
		{
			this.Host = host ?? throw new ArgumentNullException(nameof(host));
			this.Credential = credential ?? throw new ArgumentNullException(nameof(credential));
			this.WorkspaceId = workspaceId;
			this.WebApiServiceUrl = webApiServiceUrl;
		}

		public IHttpCredential Credential { get; set; }

		public Uri Host { get; set; }

		/// <summary>
		/// Gets or sets the credential for the legacy web API, when it differs from <see cref="Credential"/>.
		/// </summary>
		public IHttpCredential WebApiServiceCredential { get; set; }

		public Uri WebApiServiceUrl { get; set; }

		public int WorkspaceId { get; set; }
	}
}
