using System;
using Relativity.Transfer.Resources;

namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a Relativity file share resource for processing bulk load operations.
	/// </summary>
	public sealed class RelativityBulkLoadFileShare : RelativityFileShareBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="RelativityBulkLoadFileShare" /> class.
		/// </summary>
		/// <param name="server">The file share server instance.</param>
		/// <param name="docRoot">The document root.</param>
		/// <param name="error">The error message.</param>
		internal RelativityBulkLoadFileShare(SqlResourceServer server, string docRoot, string error)
		{
			if (server == null)
			{
				throw new ArgumentNullException(nameof(server));
			}

			ArtifactId = server.ArtifactId;
			AsperaCredential = server.AsperaCredential;
			if (AsperaCredential != null && AsperaCredential != null)
			{
				Credential = AsperaCredential.CreateCredential();
			}
			CloudInstance = server.CloudInstance;
			DocRoot = docRoot;
			Error = error;
			Name = server.Name;
			ResourceServerType = server.ResourceServerType;
			Url = server.BcpPath;
			// Runs last so it sees the cloud instance and the other values already assigned.
			AssignCloudInstanceProperties();
		}

		/// <summary>
		/// Gets the URL.
		/// </summary>
		/// <value>The URL.</value>
		public override string Url { get; }
	}
}
