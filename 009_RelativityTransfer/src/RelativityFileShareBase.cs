namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// A file share of the server's resource pools: its identity, document root, credential and,
	/// for cloud instances, the share number and tenant taken from its name.
	/// </summary>
	public abstract class RelativityFileShareBase
	{
		public int ArtifactId { get; protected set; }

		public AsperaCredential AsperaCredential { get; protected set; }

		public bool CloudInstance { get; protected set; }

		public Credential Credential { get; protected set; }

		public string DocRoot { get; protected set; }

		public string Error { get; protected set; }

		public string Name { get; protected set; }

		public int Number { get; protected set; }

		public ResourceServerType ResourceServerType { get; protected set; }

		public string TenantId { get; protected set; }

		public abstract string Url { get; }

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
