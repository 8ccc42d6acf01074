namespace Relativity.Transfer
{
	using System;
	using System.Globalization;

	using Relativity.Transfer.Resources;

	/// <summary>
	/// Defines a sql resource server.
	/// </summary>
	public sealed class SqlResourceServer
	{
		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="SqlResourceServer"/> class.
		/// </summary>
		public SqlResourceServer()
		{
			// The parameterless constructor leaves every property unset; nothing here validates
			// the object, unlike the other constructor.
			this.ArtifactId = 0;
			this.AsperaCredential = null;
			this.BcpPath = null;
			this.CloudInstance = false;
			this.Name = null;
			this.ResourceServerType = null;
			this.Version = null;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SqlResourceServer"/> class.
		/// </summary>
		/// <param name="artifactId">The artifact identifier.</param>
		/// <param name="credential">The credential.</param>
		/// <param name="name">The name.</param>
		/// <param name="serverType">Type of the server.</param>
		/// <param name="bcpPath">The Bulk Copy Program path.</param>
		/// <param name="cloudInstance">if set to <c>true</c> [cloud instance].</param>
		/// <exception cref="System.ArgumentNullException">
		/// name is null.-or-serverType is null.-or-bcpPath is null.
		/// </exception>
		/// <exception cref="System.ArgumentOutOfRangeException">artifactId is less than or equal to zero. (artifactId)</exception>
		public SqlResourceServer(
			int artifactId,
			AsperaCredential credential,
			string name,
			ResourceServerType serverType,
			string bcpPath,
			bool cloudInstance)
		{
			// Artifact ids must be positive, so zero is rejected along with negative values.
			if (artifactId < 1)
			{
				var message = string.Format(
					CultureInfo.CurrentCulture,
					CoreStrings.ArtifactOutOfRangeExceptionMessage,
					"SQL Resource Server");
				throw new ArgumentOutOfRangeException(nameof(artifactId), message);
			}

			// An empty name counts as missing and is reported as ArgumentNullException, not
			// ArgumentException.
			if (string.IsNullOrEmpty(name))
			{
				throw new ArgumentNullException(nameof(name));
			}

			if (serverType == null)
			{
				throw new ArgumentNullException(nameof(serverType));
			}

			// An empty BCP path is likewise reported as a null argument.
			if (string.IsNullOrEmpty(bcpPath))
			{
				throw new ArgumentNullException(nameof(bcpPath));
			}

			this.ArtifactId = artifactId;
			// The credential may be null; it is the only reference argument that is not checked.
			this.AsperaCredential = credential;
			this.CloudInstance = cloudInstance;
			this.Name = name;
			this.ResourceServerType = serverType;
			// Version is not set here, so it stays null until set internally.
			this.BcpPath = bcpPath;
		}

		#endregion Constructors

		#region Properties

		/// <summary>
		/// Gets the artifact identifier.
		/// </summary>
		/// <value>
		/// The artifact identifier.
		/// </value>
		public int ArtifactId { get; internal set; }

		/// <summary>
		/// Gets the Aspera credential.
		/// </summary>
		public AsperaCredential AsperaCredential { get; internal set; }

		/// <summary>
		/// Gets the Bulk Copy Program path.
		/// </summary>
		public string BcpPath { get; internal set; }

		/// <summary>
		/// Gets a value indicating whether the SQL resource server is scaled on a cloud instance.
		/// </summary>
		public bool CloudInstance { get; internal set; }

		/// <summary>
		/// Gets the name.
		/// </summary>
		public string Name { get; internal set; }

		/// <summary>
		/// Gets the type of the server.
		/// </summary>
		public ResourceServerType ResourceServerType { get; internal set; }

		/// <summary>
		/// Gets the SQL resource server version.
		/// </summary>
		public string Version { get; internal set; }

		#endregion Properties
	}
}
