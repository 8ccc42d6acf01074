namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// A file share of the server's resource pools: its identity, document root, credential and,
	/// for cloud instances, the share number and tenant taken from its name.
	/// </summary>
	public abstract class RelativityFileShareBase : FileStorageBase
	{
		public int ArtifactId { get; protected set; }

		public AsperaCredential AsperaCredential { get; protected set; }

		public string DocRoot { get; protected set; }

		public ResourceServerType ResourceServerType { get; protected set; }

		/// <summary>
		/// Tells whether the path lies in this file share, comparing with either slash.
		/// </summary>
		public bool IsBaseOf(string path)
		{
			if (string.IsNullOrEmpty(path) || string.IsNullOrEmpty(this.Url))
			{
				return false;
			}

			string root = this.Url.Replace('/', '\\').TrimEnd('\\') + "\\";
			string value = path.Replace('/', '\\');
			return value.StartsWith(root, StringComparison.OrdinalIgnoreCase)
				|| string.Equals(value.TrimEnd('\\') + "\\", root, StringComparison.OrdinalIgnoreCase);
		}

		protected void AssignCloudInstanceProperties()
		{
			if (!this.CloudInstance || string.IsNullOrEmpty(this.Name))
			{
				return;
			}

			this.Number = ResourceServerNameFormatter.GetCloudFileShareNumber(this.Name);
			this.TenantId = ResourceServerNameFormatter.GetCloudTenantId(this.Name);
		}
	}
}
