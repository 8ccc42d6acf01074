/*
 * Builds a transfer target from a file share resource server, copying the server's identity, name
 * and UNC path.
 */
namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// A file share resource server as a transfer target.
	/// </summary>
	public sealed class RelativityFileShare : RelativityFileShareBase
	{
		internal RelativityFileShare(FileShareResourceServer server, string docRoot, string error)
		{
			if (server == null)
			{
				throw new ArgumentNullException(nameof(server));
			}

			this.ArtifactId = server.ArtifactId;
			this.AsperaCredential = server.AsperaCredential;
			// Credential is set only when the server has an Aspera credential; otherwise it keeps
			// whatever the base class gives it.
			if (this.AsperaCredential != null)
			{
				this.Credential = this.AsperaCredential.CreateCredential();
			}

			this.CloudInstance = server.CloudInstance;
			this.DocRoot = docRoot;
			this.Error = error;
			this.Name = server.Name;
			this.ResourceServerType = server.ResourceServerType;
			this.Url = server.UncPath;
			// This call must come after Name is set, because the share number and tenant are taken
			// from the name.
			this.AssignCloudInstanceProperties();
		}

		public override string Url { get; }
	}
}
